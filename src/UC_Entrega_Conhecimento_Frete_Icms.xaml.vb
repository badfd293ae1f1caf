' Restricts typing in the ICMS CST field by checking each character with Verifica_Tecla_Integer
' before WPF inserts it.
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

Public Class UC_Entrega_Conhecimento_Frete_Icms

    Private Sub ICMS_CST_PreviewTextInput(sender As Object, e As TextCompositionEventArgs) Handles ICMS_CST.PreviewTextInput
        ' When the helper returns an empty string, setting Handled drops the keystroke, so the
        ' field's text never receives it.
        If Verifica_Tecla_Integer(CChar(e.Text), False) = "" Then e.Handled = True
    End Sub

End Class
