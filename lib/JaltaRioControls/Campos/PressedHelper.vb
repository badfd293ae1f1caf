''' <summary>Fundo que um controle mostra enquanto o botão do mouse está pressionado sobre ele.</summary>
Public Class PressedHelper

    Public Shared ReadOnly PressedBrushProperty As DependencyProperty = DependencyProperty.RegisterAttached("PressedBrush", GetType(Brush), GetType(PressedHelper), New PropertyMetadata(Nothing, AddressOf Ligar))

    Public Shared Function GetPressedBrush(Elemento As DependencyObject) As Brush
        Return CType(Elemento.GetValue(PressedBrushProperty), Brush)
    End Function
    Public Shared Sub SetPressedBrush(Elemento As DependencyObject, Valor As Brush)
        Elemento.SetValue(PressedBrushProperty, Valor)
    End Sub

    Private Shared Sub Ligar(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim Controle As Control = TryCast(d, Control)
        If Controle Is Nothing Then Return
        RemoveHandler Controle.PreviewMouseLeftButtonDown, AddressOf Pressionou
        RemoveHandler Controle.PreviewMouseLeftButtonUp, AddressOf Soltou
        RemoveHandler Controle.MouseLeave, AddressOf Soltou
        AddHandler Controle.PreviewMouseLeftButtonDown, AddressOf Pressionou
        AddHandler Controle.PreviewMouseLeftButtonUp, AddressOf Soltou
        AddHandler Controle.MouseLeave, AddressOf Soltou
    End Sub

    Private Shared Sub Pressionou(sender As Object, e As MouseButtonEventArgs)
        Realce_Botoes.Aplicar(CType(sender, Control), GetPressedBrush(CType(sender, Control)))
    End Sub

    Private Shared Sub Soltou(sender As Object, e As MouseEventArgs)
        Realce_Botoes.Restaurar(CType(sender, Control))
    End Sub

End Class
