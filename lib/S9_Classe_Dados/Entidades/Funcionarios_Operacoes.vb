Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Funcionarios_Operacoes: an operation an employee may use when his operations are
''' limited (Funcionarios.Operacoes_Limitadas).
''' </summary>
Public Class Funcionarios_Operacoes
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
    Public Property Ordem_Funcionario As Integer
        Get
            Return _Ordem_Funcionario
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Funcionario, value)
        End Set
    End Property

    Private _Ordem_Operacao As Integer
    Public Property Ordem_Operacao As Integer
        Get
            Return _Ordem_Operacao
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Operacao, value)
        End Set
    End Property

End Class
