' Holds a connection flag for the screen and clears it whenever the control is unloaded.
Imports System.Data.Entity
Imports System.Windows
Public Class UC_A_Fazer_Hoje



    ''' <summary>
    ''' Unloading resets the flag, so it reads False until something sets it again.
    ''' </summary>
    Private Sub Me_Unloaded(sender As Object, e As RoutedEventArgs) Handles Me.Unloaded
        _Tela_Conectou = False
    End Sub

    Dim _Tela_Conectou As Boolean
    Public Property Tela_Conectou As Boolean
        Set(value As Boolean)
            _Tela_Conectou = value
        End Set
        Get
            Return _Tela_Conectou
        End Get
    End Property

End Class
