Imports System.Windows.Controls.Primitives

''' <summary>
''' Propriedade anexada Ativar_GRID: numa lista ou grade com rolagem horizontal, a roda do mouse rola para
''' os lados em vez de para cima e para baixo.
''' </summary>
Public Class Scroll_Horizontal

    Public Shared ReadOnly Ativar_GRIDProperty As DependencyProperty =
        DependencyProperty.RegisterAttached("Ativar_GRID", GetType(Boolean), GetType(Scroll_Horizontal),
                                            New PropertyMetadata(False, AddressOf Alterou_Ativar_GRID))

    Public Shared Function GetAtivar_GRID(Elemento As DependencyObject) As Boolean
        Return CBool(Elemento.GetValue(Ativar_GRIDProperty))
    End Function

    Public Shared Sub SetAtivar_GRID(Elemento As DependencyObject, Valor As Boolean)
        Elemento.SetValue(Ativar_GRIDProperty, Valor)
    End Sub

    Private Shared Sub Alterou_Ativar_GRID(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim Elemento = TryCast(d, UIElement)
        If Elemento Is Nothing Then Exit Sub
        RemoveHandler Elemento.PreviewMouseWheel, AddressOf Rodou_Mouse
        If CBool(e.NewValue) Then AddHandler Elemento.PreviewMouseWheel, AddressOf Rodou_Mouse
    End Sub

    Private Shared Sub Rodou_Mouse(sender As Object, e As MouseWheelEventArgs)
        Dim Rolagem = Localiza_ScrollViewer(TryCast(sender, DependencyObject))
        If Rolagem Is Nothing OrElse Rolagem.ScrollableWidth <= 0 Then Exit Sub
        If e.Delta > 0 Then Rolagem.LineLeft() Else Rolagem.LineRight()
        e.Handled = True
    End Sub

    Private Shared Function Localiza_ScrollViewer(Elemento As DependencyObject) As ScrollViewer
        If Elemento Is Nothing Then Return Nothing
        If TypeOf Elemento Is ScrollViewer Then Return DirectCast(Elemento, ScrollViewer)
        For i = 0 To VisualTreeHelper.GetChildrenCount(Elemento) - 1
            Dim Achou = Localiza_ScrollViewer(VisualTreeHelper.GetChild(Elemento, i))
            If Achou IsNot Nothing Then Return Achou
        Next
        Return Nothing
    End Function

End Class
