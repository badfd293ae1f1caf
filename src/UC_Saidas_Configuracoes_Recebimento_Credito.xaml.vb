' Shows a help popup about the payment term when its button is clicked, keeping the popup in a
' field so repeated clicks never open a second one.
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media.Animation
Imports JaltaRioControls

Public Class UC_Saidas_Configuracoes_Recebimento_Credito
    Private ibh As Ajuda_Informacoes_Prazo

    Private Sub B_Ajuda_Prazo_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles B_Ajuda_Prazo.Click
        ' A new popup is built only when none exists yet or the previous one was closed.
        If (ibh Is Nothing OrElse ibh.Situacao = JaltaRioPopup_Situacao.Fechado) Then
            ibh = New Ajuda_Informacoes_Prazo
            ibh.Mostrar(Me, B_Ajuda_Prazo, Nothing)
        End If
    End Sub


End Class
