''' <summary>A check box column of the grids, with its limits of width under the names the screens use.</summary>
Public Class JaltaRioDataGridCheckBoxColumn
    Inherits DataGridCheckBoxColumn

    Public Shared ReadOnly Coluna_Maxima_LarguraProperty As DependencyProperty = DependencyProperty.Register("Coluna_Maxima_Largura", GetType(Double), GetType(JaltaRioDataGridCheckBoxColumn), New PropertyMetadata(Double.PositiveInfinity, AddressOf Propriedade_Alterada))

    Public Property Coluna_Maxima_Largura As Double
        Get
            Return CType(GetValue(Coluna_Maxima_LarguraProperty), Double)
        End Get
        Set(value As Double)
            SetValue(Coluna_Maxima_LarguraProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Coluna_Minima_LarguraProperty As DependencyProperty = DependencyProperty.Register("Coluna_Minima_Largura", GetType(Double), GetType(JaltaRioDataGridCheckBoxColumn), New PropertyMetadata(0R, AddressOf Propriedade_Alterada))

    Public Property Coluna_Minima_Largura As Double
        Get
            Return CType(GetValue(Coluna_Minima_LarguraProperty), Double)
        End Get
        Set(value As Double)
            SetValue(Coluna_Minima_LarguraProperty, value)
        End Set
    End Property


    Private Shared Sub Propriedade_Alterada(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim Coluna = DirectCast(d, JaltaRioDataGridCheckBoxColumn)
        If e.Property Is Coluna_Maxima_LarguraProperty Then Coluna.MaxWidth = e.NewValue Else Coluna.MinWidth = e.NewValue
    End Sub

End Class
