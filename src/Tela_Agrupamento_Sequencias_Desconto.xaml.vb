' Discount screen opened by the grouping screen, whose back button hides it again.
Imports System.Windows
Imports JaltaRioControls

Public Class Tela_Agrupamento_Sequencias_Desconto
    Private Sub B_Voltar_Click(sender As Object, e As RoutedEventArgs) Handles B_Voltar.Click
        S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Nothing, False, Nothing)
    End Sub


End Class
