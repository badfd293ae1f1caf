Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table View_Funcionarios_Operacoes_Saida.
''' </summary>
Public Class View_Funcionarios_Operacoes_Saida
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

    Private _Codigo_Operacao As String
    Public Property Codigo_Operacao As String
        Get
            Return _Codigo_Operacao
        End Get
        Set(value As String)
            SetProperty(_Codigo_Operacao, value)
        End Set
    End Property

    Private _Nome_Operacao As String
    Public Property Nome_Operacao As String
        Get
            Return _Nome_Operacao
        End Get
        Set(value As String)
            SetProperty(_Nome_Operacao, value)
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
