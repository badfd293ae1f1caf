' Shows the remaining-value help popup when its button is released. A new popup is created only
' when none exists or the last one has closed, so repeated clicks never open a second popup.
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRioControls

Public Class UC_Financeiro_Manutencao_Receber_Configuracao_Recibo

    Private Sub B_Ajuda_Valor_Restante_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Valor_Restante.MouseUp

        If Popup_Ajuda_Valor_Restante Is Nothing OrElse Popup_Ajuda_Valor_Restante.Situacao = JaltaRioPopup_Situacao.Fechado Then

            Popup_Ajuda_Valor_Restante = New Ajuda_Valor_Restante_M_R

            Popup_Ajuda_Valor_Restante.Mostrar(Me, B_Ajuda_Valor_Restante, Nothing)

        End If

    End Sub

    ''' <summary>
    ''' Holds the last popup shown; a closed one is replaced, not reopened.
    ''' </summary>
    Dim Popup_Ajuda_Valor_Restante As Ajuda_Valor_Restante_M_R

End Class
