''' <summary>
''' Specialises the shared Serie detail control for an entry movement item, passing False for both
''' of the base constructor's boolean flags.
''' </summary>
Public Class UC_Detalhe_Prod_Serv_Serie_Entrada
    Inherits UC_Detalhe_Prod_Serv_Serie

    Public Sub New(ByVal Movimento_Item As S9_Classes.Movimento_Item_Entrada, ByVal Retorno_Foco As Windows.Controls.Control)
        MyBase.New(Movimento_Item, False, Retorno_Foco, False)
    End Sub

End Class
