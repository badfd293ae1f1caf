Imports System.Windows

Namespace Efeitos

''' <summary>Animation.Animations="Fade_In" on an element of a screen: once the element is loaded, it fades in
''' from transparent to opaque. (In a namespace of its own: as a type of S9_Funcoes it would hide
''' System.Windows.Media.Animation from the files that import S9_Funcoes.)</summary>
Public Class Animation

    Public Shared ReadOnly AnimationsProperty As DependencyProperty = DependencyProperty.RegisterAttached("Animations", GetType(String), GetType(Animation), New PropertyMetadata("", AddressOf Animations_Mudou))

    Public Shared Function GetAnimations(Elemento As DependencyObject) As String
        Return CStr(Elemento.GetValue(AnimationsProperty))
    End Function

    Public Shared Sub SetAnimations(Elemento As DependencyObject, Valor As String)
        Elemento.SetValue(AnimationsProperty, Valor)
    End Sub

    Private Shared Sub Animations_Mudou(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim Elemento As FrameworkElement = TryCast(d, FrameworkElement)
        If Elemento Is Nothing OrElse Not String.Equals(CStr(e.NewValue), "Fade_In", StringComparison.OrdinalIgnoreCase) Then Exit Sub
        Elemento.Opacity = 0
        AddHandler Elemento.Loaded, AddressOf Elemento_Loaded
    End Sub

    Private Shared Sub Elemento_Loaded(sender As Object, e As RoutedEventArgs)
        Dim Elemento As FrameworkElement = CType(sender, FrameworkElement)
        RemoveHandler Elemento.Loaded, AddressOf Elemento_Loaded
        JaltaRio_Funcoes.Opacidade.Animar_Opacidade(Elemento, 0, 1, 300, 0, Nothing, False)
    End Sub

End Class

End Namespace
