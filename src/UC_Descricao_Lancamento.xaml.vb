' Code-behind for a XAML user control that passes each click of its OK button to the host through
' an argument-free event.
Imports System.Windows.Controls
Imports S9_Classes
Imports S9_Telas.Telas


Public Class TransactionDescriptionControl

    Public Event Clicou_OK()

    Private Sub B_Ok_Click(sender As Object, e As Windows.RoutedEventArgs) Handles B_Ok.Click
        RaiseEvent Clicou_OK()
    End Sub

End Class
