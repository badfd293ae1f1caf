Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table View_Financeiro_Contas_Bancarias_Lancamentos.
''' </summary>
Public Class View_Financeiro_Contas_Bancarias_Lancamentos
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

    Private _Tela_Origem As String
    Public Property Tela_Origem As String
        Get
            Return _Tela_Origem
        End Get
        Set(value As String)
            SetProperty(_Tela_Origem, value)
        End Set
    End Property

End Class
