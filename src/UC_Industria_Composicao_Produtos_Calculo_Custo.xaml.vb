' Cost-calculation part of the composition screen, whose only code opens the cost help popup from
' its button.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRioControls

Partial Public Class UC_Industria_Composicao_Produtos_Calculo_Custo

    Private Popup_Ajuda As Ajuda_Calculo_Custo

    Private Sub B_Ajuda_Calculo_Custo_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Calculo_Custo.MouseUp

        ' While a popup is open, further clicks are ignored, and a closed one is replaced by a new
        ' instance.
        If Popup_Ajuda Is Nothing OrElse Popup_Ajuda.Situacao = JaltaRioPopup_Situacao.Fechado Then

            Popup_Ajuda = New Ajuda_Calculo_Custo
            Popup_Ajuda.Mostrar(Me, B_Ajuda_Calculo_Custo, Nothing)

        End If
    End Sub
End Class
