''' <summary>
''' The screens' vector icon: a figure drawn from the geometry of Data (filled, stretched), with a
''' Padding of space left around it.
''' </summary>
Public Class Code_Path_Padrao
    Inherits JaltaRioControls.JaltaRioPath

    Public Shared ReadOnly PaddingProperty As DependencyProperty = DependencyProperty.Register("Padding", GetType(Thickness), GetType(Code_Path_Padrao), New PropertyMetadata(New Thickness(0), AddressOf Padding_Mudou))

    Public Property Padding As Thickness
        Get
            Return CType(GetValue(PaddingProperty), Thickness)
        End Get
        Set(value As Thickness)
            SetValue(PaddingProperty, value)
        End Set
    End Property

    ' A shape draws nothing outside its figure, so the space around it is kept as margin.
    Private Shared Sub Padding_Mudou(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim Icone = CType(d, Code_Path_Padrao)
        Dim Antes = CType(e.OldValue, Thickness), Depois = CType(e.NewValue, Thickness), M = Icone.Margin
        Icone.Margin = New Thickness(M.Left - Antes.Left + Depois.Left, M.Top - Antes.Top + Depois.Top, M.Right - Antes.Right + Depois.Right, M.Bottom - Antes.Bottom + Depois.Bottom)
    End Sub

End Class
