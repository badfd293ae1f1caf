' Search panel whose back button hides it through Ocultar_Tela.
Imports System.Windows

Public Class UC_Busca_Serie

    Private Sub B_Voltar_Click(sender As Object, e As RoutedEventArgs) Handles B_Voltar.Click
        S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Nothing, False, Nothing)

    End Sub

End Class
