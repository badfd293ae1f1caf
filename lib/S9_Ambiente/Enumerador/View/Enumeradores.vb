Imports System.Windows

Namespace Enumerador.View

    ''' <summary>
    ''' Attached Texto: the text an item of an enum-filled list shows, set in XAML on the item.
    ''' </summary>
    Public Class Enumeradores

        Public Shared ReadOnly TextoProperty As DependencyProperty =
            DependencyProperty.RegisterAttached("Texto", GetType(String), GetType(Enumeradores), New PropertyMetadata(""))

        Public Shared Function GetTexto(Elemento As DependencyObject) As String
            Return CStr(Elemento.GetValue(TextoProperty))
        End Function

        Public Shared Sub SetTexto(Elemento As DependencyObject, Valor As String)
            Elemento.SetValue(TextoProperty, Valor)
        End Sub

    End Class

End Namespace
