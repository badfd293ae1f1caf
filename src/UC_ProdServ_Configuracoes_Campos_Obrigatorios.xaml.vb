''' <summary>
''' Shows the required-fields help popup when its help button is released, passing this control and
''' the button.
''' </summary>
Public Class ProdServRequiredFieldsControl

    Private elo As Ajuda_Campos_Obrigatorios_ProdServ

    Private Sub B_Ajuda_Campos_Obrigatorios_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_Campos_Obrigatorios.MouseUp

        ' While a popup is still open, further clicks do nothing, so at most one shows.
        If Me.elo Is Nothing OrElse Me.elo.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechada Then

            Me.elo = New Ajuda_Campos_Obrigatorios_ProdServ
            Me.elo.Mostrar(Me, Me.B_Ajuda_Campos_Obrigatorios)

        End If

    End Sub

End Class
