Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Markup

' The XAML namespace under which the screens set the focus helpers (s9:Predict.Focus).
<Assembly: XmlnsDefinition("http://schemas.s9.com/xaml", "S9_Funcoes")>

''' <summary>Predict.Focus="True" on a screen: once the screen is loaded, the focus goes to the first element
''' of it that takes the focus.</summary>
Public Class Predict

    Public Shared ReadOnly FocusProperty As DependencyProperty = DependencyProperty.RegisterAttached("Focus", GetType(Boolean), GetType(Predict), New PropertyMetadata(False, AddressOf Focus_Mudou))

    Public Shared Function GetFocus(Elemento As DependencyObject) As Boolean
        Return CBool(Elemento.GetValue(FocusProperty))
    End Function

    Public Shared Sub SetFocus(Elemento As DependencyObject, Valor As Boolean)
        Elemento.SetValue(FocusProperty, Valor)
    End Sub

    Private Shared Sub Focus_Mudou(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim Elemento As FrameworkElement = TryCast(d, FrameworkElement)
        If Elemento Is Nothing OrElse Not CBool(e.NewValue) Then Exit Sub
        If Elemento.IsLoaded Then
            Focar(Elemento)
        Else
            AddHandler Elemento.Loaded, AddressOf Elemento_Loaded
        End If
    End Sub

    Private Shared Sub Elemento_Loaded(sender As Object, e As RoutedEventArgs)
        Dim Elemento As FrameworkElement = CType(sender, FrameworkElement)
        RemoveHandler Elemento.Loaded, AddressOf Elemento_Loaded
        Focar(Elemento)
    End Sub

    Private Shared Sub Focar(Elemento As FrameworkElement)
        If Not GetFocus(Elemento) Then Exit Sub
        Elemento.MoveFocus(New TraversalRequest(FocusNavigationDirection.First))
    End Sub

End Class
