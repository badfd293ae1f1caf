Imports System.Windows
Imports System.Windows.Input

''' <summary>
''' The field a field hands the focus to (ProximoFoco, by its x:Name in the same screen): Enter in the field moves the
''' focus there instead of staying.
''' </summary>
Public Class Foco

    Public Shared ReadOnly ProximoFocoProperty As DependencyProperty = DependencyProperty.RegisterAttached("ProximoFoco", GetType(String), GetType(Foco), New PropertyMetadata(Nothing, AddressOf ProximoFoco_Mudou))

    Public Shared Function GetProximoFoco(Elemento As DependencyObject) As String
        Return CStr(Elemento.GetValue(ProximoFocoProperty))
    End Function

    Public Shared Sub SetProximoFoco(Elemento As DependencyObject, Valor As String)
        Elemento.SetValue(ProximoFocoProperty, Valor)
    End Sub

    Private Shared Sub ProximoFoco_Mudou(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim Elemento = TryCast(d, UIElement)
        If Elemento Is Nothing Then Exit Sub
        RemoveHandler Elemento.PreviewKeyDown, AddressOf Tecla_Pressionada
        If Not String.IsNullOrEmpty(CStr(e.NewValue)) Then AddHandler Elemento.PreviewKeyDown, AddressOf Tecla_Pressionada
    End Sub

    Private Shared Sub Tecla_Pressionada(sender As Object, e As KeyEventArgs)
        If e.Key <> Key.Enter AndAlso e.Key <> Key.Return Then Exit Sub
        Dim Elemento = TryCast(sender, FrameworkElement)
        If Elemento Is Nothing Then Exit Sub
        Dim Destino = TryCast(Elemento.FindName(GetProximoFoco(Elemento)), UIElement)
        If Destino Is Nothing OrElse Not Destino.IsEnabled OrElse Not Destino.IsVisible Then Exit Sub
        e.Handled = Destino.Focus()
    End Sub

End Class
