' Shows the installment help popup anchored to its help button when that button is released,
' reusing the open popup instead of opening another.
Imports System.Windows.Input

Public Class UC_Caixa_Movimento_Parcelamento_v2

    Private Sub B_Ajuda_Parcelamento_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Parcelamento.MouseUp
        Static fvn As Ajuda_Parcelamento

        ' Only builds a new popup when none exists or the stored one reports closed, so repeated
        ' clicks don't stack popups.
        If fvn Is Nothing OrElse fvn.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then
            fvn = New Ajuda_Parcelamento
            fvn.Mostrar(Me, B_Ajuda_Parcelamento, Nothing)
        End If

    End Sub
End Class
