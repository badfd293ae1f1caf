' Closes this entries detail screen when the back button is clicked.
Imports System.Windows
Imports S9_Funcoes

Public Class UC_Consignacao_Detalhe_Entradas

    Private Sub B_Voltar_Click(sender As Object, e As RoutedEventArgs) Handles B_Voltar.Click

        Ocultar_Tela(Me, 300, 0, True, Nothing, False, Nothing)

    End Sub

End Class
