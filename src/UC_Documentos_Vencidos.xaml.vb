' Exposes a Classe_Aviso_Documentos_Vencidos instance as Controlador, and unloading does nothing.
Imports System.Windows
Public Class UC_Documentos_Vencidos

    Private Sub Me_Unloaded(sender As Object, e As RoutedEventArgs) Handles Me.Unloaded

    End Sub

    ''' <summary>
    ''' This is a plain backing field whose setter raises no change notification, so a binding is
    ''' not told when it is replaced.
    ''' </summary>
    Dim _Controlador As S9_Classes.Classe_Aviso_Documentos_Vencidos
    Public Property Controlador As S9_Classes.Classe_Aviso_Documentos_Vencidos
        Set(value As S9_Classes.Classe_Aviso_Documentos_Vencidos)
            _Controlador = value
        End Set
        Get
            Return _Controlador
        End Get
    End Property

End Class
