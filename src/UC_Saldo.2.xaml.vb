Imports System.Windows
Imports S9_Classes
Imports S9_Funcoes
Partial Public Class UC_Saldo


    Private Sub Me_Unloaded(sender As Object, e As RoutedEventArgs) Handles Me.Unloaded

    End Sub

    Public Property Controlador As ViewModel
        Set(value As ViewModel)
            ' A Nothing assignment is ignored and the previous controller stays, so the controller
            ' cannot be cleared this way.
            If value Is Nothing Then Exit Property
            _Controlador = value

        End Set
        Get
            Return _Controlador
        End Get
    End Property


End Class
