' Filters typing in the COFINS CST box during the preview stage, so a character reaches the text
' only when Verifica_Tecla_Integer accepts it.
Imports System.Windows.Controls.Primitives
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Animation
Imports System.Windows.Input
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Ambiente
Imports S9_Utilitarios_Dados.Ambiente
Imports S9_Funcoes.Funcoes
Imports JaltaRioControls
Imports sl = System.Linq
Imports fe = System.Windows.FrameworkElement
Imports fc = System.Windows.FocusManager

Partial Public Class UC_Entrega_Conhecimento_Frete_Cofins

    Private Sub CST_Cofins_PreviewTextInput(sender As Object, e As TextCompositionEventArgs) Handles CST_Cofins.PreviewTextInput
        ' Only the first character of e.Text is checked, and an empty result marks the input
        ' handled, which discards the keystroke.
        If Verifica_Tecla_Integer(CChar(e.Text), False) = "" Then e.Handled = True
    End Sub

End Class
