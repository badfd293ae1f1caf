Imports System.Windows

''' <summary>
''' Attached property of the elements of a contact list that show an employee: Usuario is the user (employee) the
''' element shows, kept on the element for whoever reads it (the messages screen's contact templates bind it).
''' </summary>
Public Class Properties

    Public Shared ReadOnly UsuarioProperty As DependencyProperty = DependencyProperty.RegisterAttached("Usuario", GetType(Object), GetType(Properties), New PropertyMetadata(Nothing))

    Public Shared Function GetUsuario(ByVal element As DependencyObject) As Object
        Return element.GetValue(UsuarioProperty)
    End Function

    Public Shared Sub SetUsuario(ByVal element As DependencyObject, ByVal value As Object)
        element.SetValue(UsuarioProperty, value)
    End Sub

End Class
