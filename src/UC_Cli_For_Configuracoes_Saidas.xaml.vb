' Each of the two help buttons opens its own help popup when the mouse is released, and keeps that
' popup in a Static variable so a click while it is open opens no second copy; every click then
' moves focus onward.
Imports System.Data.SqlClient
Imports System.Windows.Controls.Primitives
Imports S9_Classes.Banco_de_Dados
Imports S9_Classes.Banco_de_Dados.Cli_For

Public Class UC_Cli_For_Configuracoes_Saidas

    Private Sub B_Ajuda_Formas_Pagamento_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_Formas_Pagamento.MouseUp
        ' Static keeps the last popup across clicks on this control instance, so its Situacao can
        ' be checked on the next click.
        Static Ajuda_Formas_Pagamento As Ajuda_Formas_Pagamento_CliFor
        ' A new popup is built only on the first click or after the previous one reports Fechado.
        If Ajuda_Formas_Pagamento Is Nothing OrElse Ajuda_Formas_Pagamento.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then
            Ajuda_Formas_Pagamento = New Ajuda_Formas_Pagamento_CliFor
            Ajuda_Formas_Pagamento.Mostrar(Me, Me.B_ajuda_Formas_Pagamento, Nothing)
        End If
        ' Runs even when no popup was opened, so focus always leaves the button.
        Me.MoveFocus(New System.Windows.Input.TraversalRequest(System.Windows.Input.FocusNavigationDirection.Next))
    End Sub

    Private Sub B_Ajuda_Limite_Credito_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_Limite_Credito.MouseUp
        ' Holds its own popup, tracked apart from the one above.
        Static Ajuda_Limite_Credito As Ajuda_Limite_Credito_CliFor
        If Ajuda_Limite_Credito Is Nothing OrElse Ajuda_Limite_Credito.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then
            Ajuda_Limite_Credito = New Ajuda_Limite_Credito_CliFor
            Ajuda_Limite_Credito.Mostrar(Me, Me.B_ajuda_Limite_Credito, Nothing)
        End If
        Me.MoveFocus(New System.Windows.Input.TraversalRequest(System.Windows.Input.FocusNavigationDirection.Next))
    End Sub

End Class
