Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Funcionarios_Historico: one entry of the career history of an employee (date, position, salary, description).
''' </summary>
Public Class Funcionarios_Historico
    Inherits BindableBase

    Private _Ordem As Integer
    Public Property Ordem As Integer
        Get
            Return _Ordem
        End Get
        Set(value As Integer)
            SetProperty(_Ordem, value)
        End Set
    End Property

    Private _Ordem_Funcionario As Integer
    ''' <summary>Ordem of the employee.</summary>
    Public Property Ordem_Funcionario As Integer
        Get
            Return _Ordem_Funcionario
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Funcionario, value)
        End Set
    End Property

    Private _Data As Date?
    Public Property Data As Date?
        Get
            Return _Data
        End Get
        Set(value As Date?)
            SetProperty(_Data, value)
        End Set
    End Property

    Private _Cargo As String = ""
    Public Property Cargo As String
        Get
            Return _Cargo
        End Get
        Set(value As String)
            SetProperty(_Cargo, value)
        End Set
    End Property

    Private _Salario As Decimal
    Public Property Salario As Decimal
        Get
            Return _Salario
        End Get
        Set(value As Decimal)
            SetProperty(_Salario, value)
        End Set
    End Property

    Private _Descricao As String = ""
    Public Property Descricao As String
        Get
            Return _Descricao
        End Get
        Set(value As String)
            SetProperty(_Descricao, value)
        End Set
    End Property

End Class
