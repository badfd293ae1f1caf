' The back button hides this control through Ocultar_Tela, with the same 300 that Exibir_Tela
' receives when the screen opens.
Imports System.Windows
Imports System.Windows.Controls
Imports S9_Funcoes.Modulo_Animacoes

Public Class Tela_Bridge_Exportar_Movimentacao_Configuracao
    Inherits UserControl

    Private Sub B_Voltar_Click(sender As Object, e As RoutedEventArgs) Handles B_Voltar.Click
        Ocultar_Tela(Me, 300, 0, True, Nothing, False, Nothing)
    End Sub

End Class
