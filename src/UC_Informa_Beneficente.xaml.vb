' Raises Pressionou_OK whenever the B_Gravar button is clicked, leaving the handling to
' subscribers.
Imports System.Windows
Imports S9_Funcoes
Public Class UC_Informa_Beneficente

    Public Event Pressionou_OK()

    Private Sub B_Gravar_Click(sender As Object, e As RoutedEventArgs) Handles B_Gravar.Click
        RaiseEvent Pressionou_OK()
    End Sub


End Class
