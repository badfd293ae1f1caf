' Opens the substitutions help popup, anchored to its help button, when the mouse is released over
' that button. A new popup is built only when none exists or the last one is closed, so repeated
' clicks don't stack copies.
Imports System.Windows.Input
Imports JaltaRioControls
Public Class UC_Envio_Email_Impressao_Cartas_Substituicoes
    Public Property Tela_Pai As Tela_Envio_Email_Impressao_Cartas

    Private Ajuda_Substituicoes As Ajuda_Substituicoes_Envio_Email_Cartas

    Private Sub B_Ajuda_Substituicoes_Envio_Email_Cartas_PreviewMouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Substituicoes_Envio_Email_Cartas.PreviewMouseUp
        If Ajuda_Substituicoes Is Nothing OrElse Ajuda_Substituicoes.Situacao = JaltaRioPopup_Situacao.Fechado Then
            Ajuda_Substituicoes = New Ajuda_Substituicoes_Envio_Email_Cartas
            Ajuda_Substituicoes.Mostrar(Me, B_Ajuda_Substituicoes_Envio_Email_Cartas, Nothing)
        End If
    End Sub

End Class
