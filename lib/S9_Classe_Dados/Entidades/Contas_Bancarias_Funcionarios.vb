Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Contas_Bancarias_Funcionarios: an employee who may move a bank account whose movement is
''' restricted (Contas_Bancarias.Restringir_Funcionarios).
''' </summary>
Public Class Contas_Bancarias_Funcionarios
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

    Private _Ordem_Conta_Bancaria As Integer
    Public Property Ordem_Conta_Bancaria As Integer
        Get
            Return _Ordem_Conta_Bancaria
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Conta_Bancaria, value)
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

End Class
