Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRioControls

Partial Public Class Tela_Industria_Composicao_Produtos
    Inherits JaltaRioTela_Acoplavel

    Private Popup_Ajuda As Ajuda_Composicao_Produto

    Private Sub B_Ajuda_Composicao_Produto_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Composicao_Produto.MouseUp

        ' Clicks while the popup is still open do nothing; once it is closed, a fresh instance
        ' replaces the old one.
        If Popup_Ajuda Is Nothing OrElse Popup_Ajuda.Situacao = JaltaRioPopup_Situacao.Fechado Then

            Popup_Ajuda = New Ajuda_Composicao_Produto
            Popup_Ajuda.Mostrar(Me, B_Ajuda_Composicao_Produto, Nothing)

        End If
    End Sub
End Class
