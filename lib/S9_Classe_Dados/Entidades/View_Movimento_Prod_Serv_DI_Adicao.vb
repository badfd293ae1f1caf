Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table View_Movimento_Prod_Serv_DI_Adicao.
''' </summary>
Public Class View_Movimento_Prod_Serv_DI_Adicao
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
