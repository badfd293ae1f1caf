' Closes this control when its back button is clicked, by calling Ocultar_Tela with fixed
' arguments.
Imports S9_Funcoes.Modulo_Animacoes

Partial Public Class UC_Cobranca_Manutencao_Calcular

    Private Sub B_Voltar_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles B_Voltar.Click

        Call Ocultar_Tela(Me, 300, 0, True, Nothing, False, Nothing)

    End Sub

End Class
