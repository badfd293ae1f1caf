Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table View_Funcionarios_Historico.
''' </summary>
Public Class View_Funcionarios_Historico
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

    Private _Cargo As String
    Public Property Cargo As String
        Get
            Return _Cargo
        End Get
        Set(value As String)
            SetProperty(_Cargo, value)
        End Set
    End Property

    Private _Descricao As String
    Public Property Descricao As String
        Get
            Return _Descricao
        End Get
        Set(value As String)
            SetProperty(_Descricao, value)
        End Set
    End Property

    Private _Salario As String
    Public Property Salario As String
        Get
            Return _Salario
        End Get
        Set(value As String)
            SetProperty(_Salario, value)
        End Set
    End Property

End Class
