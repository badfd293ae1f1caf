' Handles the Unloaded event of UC_Saldo with an empty body.
Imports System.Windows
Imports S9_Classes
Imports S9_Funcoes
Partial Public Class UC_Saldo


    Private Sub Me_Unloaded(sender As Object, e As RoutedEventArgs) Handles Me.Unloaded

    End Sub



End Class
