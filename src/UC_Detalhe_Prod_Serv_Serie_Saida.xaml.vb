''' <summary>
''' Specialises the shared Serie detail control for an exit movement item, passing True for both
''' base flags, then forwards the caller's options to the serial text box and the item's controller.
''' </summary>
Public Class UC_Detalhe_Prod_Serv_Serie_Saida
    Inherits UC_Detalhe_Prod_Serv_Serie

    Public Sub New(ByVal Movimento_Item As S9_Classes.Movimento_Item_Saida, ByVal Retorno_Foco As Windows.Controls.Control, Optional ByVal Habilita_Buscar_Serie As Boolean = True, Optional Verificar_Configuracao As Boolean = False)
        MyBase.New(Movimento_Item, True, Retorno_Foco, True)
        Me.TextBox_Serie.Busca = Habilita_Buscar_Serie
        ' Sets the flag on the item's controller rather than on this control, and omitting the
        ' argument still assigns False.
        Movimento_Item.Controlador_Movimento_Item_Serie.Verificar_Configuracao = Verificar_Configuracao
    End Sub
End Class
