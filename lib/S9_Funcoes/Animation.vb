Imports System.Windows
Imports System.Windows.Media.Animation

''' <summary>Animations set in markup: Animation.Animations="Fade_In" fades the element in when it is loaded.</summary>
Public Class Animation

    Public Shared ReadOnly AnimationsProperty As DependencyProperty =
        DependencyProperty.RegisterAttached("Animations", GetType(String), GetType(Animation),
                                            New PropertyMetadata("", AddressOf Animations_Alterado))

    Public Shared Sub SetAnimations(Elemento As DependencyObject, Valor As String)
        Elemento.SetValue(AnimationsProperty, Valor)
    End Sub

    Public Shared Function GetAnimations(Elemento As DependencyObject) As String
        Return CStr(Elemento.GetValue(AnimationsProperty))
    End Function

    Private Shared Sub Animations_Alterado(Elemento As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim FE As FrameworkElement = TryCast(Elemento, FrameworkElement)
        If FE Is Nothing Then Exit Sub
        RemoveHandler FE.Loaded, AddressOf Carregado
        If Not String.IsNullOrEmpty(CStr(e.NewValue)) Then AddHandler FE.Loaded, AddressOf Carregado
    End Sub

    Private Shared Sub Carregado(sender As Object, e As RoutedEventArgs)
        Dim FE As FrameworkElement = DirectCast(sender, FrameworkElement)
        For Each Nome As String In GetAnimations(FE).Split({","c, " "c}, StringSplitOptions.RemoveEmptyEntries)
            Select Case Nome
                Case "Fade_In"
                    FE.BeginAnimation(UIElement.OpacityProperty, New DoubleAnimation(0, 1, New Duration(TimeSpan.FromMilliseconds(300))))
                Case "Fade_Out"
                    FE.BeginAnimation(UIElement.OpacityProperty, New DoubleAnimation(1, 0, New Duration(TimeSpan.FromMilliseconds(300))))
            End Select
        Next
    End Sub

End Class
