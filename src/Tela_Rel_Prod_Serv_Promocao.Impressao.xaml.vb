' Opens the promotions report behind a wait spinner with no search step. An error shows a dialog
' with the message and the full exception text, and the spinner is hidden afterwards either way.
Imports S9_Classes
Imports S9_Funcoes

Partial Public Class Tela_Rel_Prod_Serv_Promocao
    Private Async Sub btnImprimir_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        Dim Espera_Circular As New Espera_Circular
        Try
            Await Exibir_TelaAsync(Espera_Circular, Me.Tela_Raiz, Me.Tela_Em_Si)
            Me.Controlador.Abrir_Relatorio()
        Catch ex As Exception
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, _
                           "ERRO", ex.Message, ex.ToString)
        End Try

        Await Ocultar_TelaAsync(Espera_Circular)
    End Sub
End Class
