''' <summary>Fundo que um controle mostra enquanto o mouse está sobre ele.</summary>
Public Class MouseOverHelper

    Public Shared ReadOnly MouseOverBrushProperty As DependencyProperty = DependencyProperty.RegisterAttached("MouseOverBrush", GetType(Brush), GetType(MouseOverHelper), New PropertyMetadata(Nothing, AddressOf Ligar))

    Public Shared Function GetMouseOverBrush(Elemento As DependencyObject) As Brush
        Return CType(Elemento.GetValue(MouseOverBrushProperty), Brush)
    End Function
    Public Shared Sub SetMouseOverBrush(Elemento As DependencyObject, Valor As Brush)
        Elemento.SetValue(MouseOverBrushProperty, Valor)
    End Sub

    Private Shared Sub Ligar(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim Controle As Control = TryCast(d, Control)
        If Controle Is Nothing Then Return
        RemoveHandler Controle.MouseEnter, AddressOf Entrou
        RemoveHandler Controle.MouseLeave, AddressOf Saiu
        AddHandler Controle.MouseEnter, AddressOf Entrou
        AddHandler Controle.MouseLeave, AddressOf Saiu
    End Sub

    Private Shared Sub Entrou(sender As Object, e As MouseEventArgs)
        Realce_Botoes.Aplicar(CType(sender, Control), GetMouseOverBrush(CType(sender, Control)))
    End Sub

    Private Shared Sub Saiu(sender As Object, e As MouseEventArgs)
        Realce_Botoes.Restaurar(CType(sender, Control))
    End Sub

End Class
