Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table View_Cli_For_Informacoes_Financeiro.
''' </summary>
Public Class View_Cli_For_Informacoes_Financeiro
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

    Private _Ordem_Filial As Integer
    Public Property Ordem_Filial As Integer
        Get
            Return _Ordem_Filial
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Filial, value)
        End Set
    End Property

    Private _Tipo_Conta As String
    Public Property Tipo_Conta As String
        Get
            Return _Tipo_Conta
        End Get
        Set(value As String)
            SetProperty(_Tipo_Conta, value)
        End Set
    End Property

End Class
