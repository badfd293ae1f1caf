Imports System.Windows.Controls.Primitives

''' <summary>Fundo e borda que um botão de alternar (ToggleButton) mostra enquanto está marcado.</summary>
Public Class ToggleButtonHelper

    Public Shared ReadOnly IsCheckedBackgroundProperty As DependencyProperty = DependencyProperty.RegisterAttached("IsCheckedBackground", GetType(Brush), GetType(ToggleButtonHelper), New PropertyMetadata(Nothing, AddressOf Ligar))
    Public Shared ReadOnly IsCheckedBorderBrushProperty As DependencyProperty = DependencyProperty.RegisterAttached("IsCheckedBorderBrush", GetType(Brush), GetType(ToggleButtonHelper), New PropertyMetadata(Nothing, AddressOf Ligar))
    Private Shared ReadOnly Borda_OriginalProperty As DependencyProperty = DependencyProperty.RegisterAttached("Borda_Original", GetType(Object), GetType(ToggleButtonHelper), New PropertyMetadata(DependencyProperty.UnsetValue))

    Public Shared Function GetIsCheckedBackground(Elemento As DependencyObject) As Brush
        Return CType(Elemento.GetValue(IsCheckedBackgroundProperty), Brush)
    End Function
    Public Shared Sub SetIsCheckedBackground(Elemento As DependencyObject, Valor As Brush)
        Elemento.SetValue(IsCheckedBackgroundProperty, Valor)
    End Sub

    Public Shared Function GetIsCheckedBorderBrush(Elemento As DependencyObject) As Brush
        Return CType(Elemento.GetValue(IsCheckedBorderBrushProperty), Brush)
    End Function
    Public Shared Sub SetIsCheckedBorderBrush(Elemento As DependencyObject, Valor As Brush)
        Elemento.SetValue(IsCheckedBorderBrushProperty, Valor)
    End Sub

    Private Shared Sub Ligar(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim Botao As ToggleButton = TryCast(d, ToggleButton)
        If Botao Is Nothing Then Return
        RemoveHandler Botao.Checked, AddressOf Atualizar
        RemoveHandler Botao.Unchecked, AddressOf Atualizar
        AddHandler Botao.Checked, AddressOf Atualizar
        AddHandler Botao.Unchecked, AddressOf Atualizar
        If Botao.IsChecked = True Then Atualizar(Botao, Nothing)
    End Sub

    Private Shared Sub Atualizar(sender As Object, e As RoutedEventArgs)
        Dim Botao As ToggleButton = CType(sender, ToggleButton)
        If Botao.IsChecked = True Then
            Realce_Botoes.Aplicar(Botao, GetIsCheckedBackground(Botao))
            If GetIsCheckedBorderBrush(Botao) IsNot Nothing Then
                If Botao.ReadLocalValue(Borda_OriginalProperty) Is DependencyProperty.UnsetValue Then Botao.SetValue(Borda_OriginalProperty, Botao.ReadLocalValue(Control.BorderBrushProperty))
                Botao.BorderBrush = GetIsCheckedBorderBrush(Botao)
            End If
        Else
            Realce_Botoes.Restaurar(Botao)
            Dim Borda As Object = Botao.ReadLocalValue(Borda_OriginalProperty)
            If Borda IsNot DependencyProperty.UnsetValue Then
                Botao.ClearValue(Borda_OriginalProperty)
                If TypeOf Borda Is Brush Then Botao.BorderBrush = CType(Borda, Brush) Else Botao.ClearValue(Control.BorderBrushProperty)
            End If
        End If
    End Sub

End Class
