' Passes clicks on this panel to the parent screen's controller and to a help popup, keeping only
' one popup open at a time.
Imports System.Windows
Imports System.Windows.Input

Public Class EmailSystemFieldsPanel

   ''' <summary>
   ''' Must be set before any checkbox is clicked, because the click handler uses it without
   ''' checking for Nothing.
   ''' </summary>
   Public Property Tela_Pai As Tela_Configuracao_Layout_Email

   Private Sub CheckBox_Valor_Click(sender As Object, e As RoutedEventArgs)

      Tela_Pai.Controlador.Atualiza_Valores()

   End Sub

   Private ajuda As Ajuda_Mostrar_Campos

   Private Sub B_Ajuda_Mostrar_Campos_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Mostrar_Campos.MouseUp

      ' A new popup is made only when none exists or the last one was closed, so repeated clicks
      ' don't open more popups.
      If ajuda Is Nothing OrElse ajuda.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then
         ajuda = New Ajuda_Mostrar_Campos

         '--------------------------------------------------------------
         ' MÉTODO DE MOSTRAR, NÃO ALTERAR -- INICIO
         '--------------------------------------------------------------
         ajuda.Mostrar(Me, B_Ajuda_Mostrar_Campos)
         '--------------------------------------------------------------
         ' MÉTODO DE MOSTRAR, NÃO ALTERAR -- FIM
         '--------------------------------------------------------------

      End If

   End Sub

End Class
