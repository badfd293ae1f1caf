''' <summary>
''' Code-behind whose help button opens a popup anchored to itself. The field keeps the last popup,
''' so a new one is created only when none exists or the previous one reports Fechado.
''' </summary>
Public Class UC_Financeiro_Manutencao_Contas_Pagar_Configuracao_Recibo

    Private Popup_Ajuda_Valor_Restante As Ajuda_Valor_Restante_C_P
    Private Sub B_Ajuda_Valor_Restante_MouseUp(sender As Object, e As Input.MouseButtonEventArgs) Handles B_Ajuda_Valor_Restante.MouseUp
        If Popup_Ajuda_Valor_Restante Is Nothing OrElse Popup_Ajuda_Valor_Restante.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then
            Popup_Ajuda_Valor_Restante = New Ajuda_Valor_Restante_C_P
            Popup_Ajuda_Valor_Restante.Mostrar(Me, B_Ajuda_Valor_Restante)
        End If
    End Sub

End Class
