Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Financeiro_Contas_Bancarias_Lancamentos.
''' </summary>
Public Class Financeiro_Contas_Bancarias_Lancamentos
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

End Class
