''' <summary>
''' Specialises the shared Serie detail control for any movement item, passing True then False as
''' base flags, enabling search and hiding file insertion.
''' </summary>
Public Class UC_Detalhe_Prod_Serv_Serie_Expedicao
    Inherits UC_Detalhe_Prod_Serv_Serie

    Public Sub New(ByVal Item As S9_Classes.Movimento_Item, ByVal Retorno_Foco As Windows.Controls.Control)
        MyBase.New(Item, True, Retorno_Foco, False)
        Me.TextBox_Serie.Busca = True
        ' Collapsed, not Hidden, so the button also gives up its layout space.
        Me.Button_Inserir_Serie_Arquivo.Visibility = Windows.Visibility.Collapsed
    End Sub

End Class
