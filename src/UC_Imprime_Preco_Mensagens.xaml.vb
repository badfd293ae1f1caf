' Shows a help popup anchored to this control's button, creating it only when no earlier one is
' still open.
Imports System.Windows
Imports System.Windows.Controls

Partial Public Class UC_Imprime_Preco_Mensagens
    Inherits UserControl


    Private Sub B_Ajuda_Imprimir_Precos_Mensagens_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles B_Ajuda_Imprimir_Precos_Mensagens.Click
        If eba Is Nothing OrElse eba.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then
            eba = New UC_Ajuda_Mensagens

            eba.Mostrar(Me, B_Ajuda_Imprimir_Precos_Mensagens)
        End If
    End Sub
#Region " Pop Ups "
    ''' <summary>
    ''' Kept between clicks to detect an open popup.
    ''' </summary>
    Dim eba As UC_Ajuda_Mensagens
#End Region

End Class
