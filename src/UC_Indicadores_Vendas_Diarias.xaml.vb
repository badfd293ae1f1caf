' Implements INotifyPropertyChanged. Its Loaded handler, and the Unload method called on Unloaded,
' have empty bodies.
Imports System.ComponentModel
Imports System.Windows
Partial Public Class DockableScreen3
    Implements INotifyPropertyChanged



    Sub Me_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded


    End Sub





    Private Sub Me_Unloaded(sender As Object, e As RoutedEventArgs) Handles Me.Unloaded
        Unload()
    End Sub


    Sub Unload()

    End Sub

End Class
