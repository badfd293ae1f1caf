' Hands this control to Ocultar_Tela when its back button is clicked.
Imports System.Windows
Imports S9_Funcoes

Public Class UC_Movimento_Layout_Especial_Troca_Vendedor
    Private Sub B_Voltar_Click(sender As Object, e As RoutedEventArgs) Handles B_Voltar.Click

        Ocultar_Tela(Me)

    End Sub
End Class
