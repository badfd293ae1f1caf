' On load, the email layout screen is fixed to the DAV_OS screen type: its code is selected in
' Combo_Tela and the combo is disabled.
Imports System.Windows

Public Class Tela_Configuracao_Layout_Email_Fiscal
    Inherits Tela_Configuracao_Layout_Email

    Private Sub Tela_Configuracao_Layout_Email_Fiscal_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Me.Combo_Tela.SelectedValue = JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Tipo_Tela_Email.DAV_OS)
        ' Disabled after the selection, so the user cannot switch the layout away from DAV_OS.
        Me.Combo_Tela.IsEnabled = False
    End Sub
End Class
