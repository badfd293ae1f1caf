Imports System.Windows
Imports S9_Classes
Public Class UC_Compromissos

    Private Sub Me_Unloaded(sender As Object, e As RoutedEventArgs) Handles Me.Unloaded

    End Sub

    Dim _Controlador As ViewModel
    ''' <summary>
    ''' The setter only stores the controller. Nothing is searched or loaded from it here.
    ''' </summary>
    Public Property Controlador As ViewModel
        Set(value As ViewModel)
            _Controlador = value

        End Set
        Get
            Return _Controlador
        End Get
    End Property

End Class
