' A mouse press on the configure menu opens a new configuration screen through Exibir_Tela,
' passing this screen's Tela_Raiz and Tela_Em_Si.
Imports System.Windows.Input
Imports S9_Funcoes.Modulo_Animacoes

Public Class Tela_Bridge_Exportar_Movimentacao
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

    Private Sub Menu_Configurar_Tela_MouseDown(sender As Object, e As MouseButtonEventArgs)
        Dim Tela As New Tela_Bridge_Exportar_Movimentacao_Configuracao
        Exibir_Tela(Tela, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
    End Sub

End Class
