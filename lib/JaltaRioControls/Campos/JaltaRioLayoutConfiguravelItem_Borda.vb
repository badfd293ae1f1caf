''' <summary>Uma borda (quadro) posta no layout de impressão; Corner_Radius_Borda arredonda os cantos.</summary>
Public Class JaltaRioLayoutConfiguravelItem_Borda
    Inherits JaltaRioLayoutConfiguravelItem

    Private ReadOnly _Quadro As New Border With {.BorderBrush = Brushes.Black, .BorderThickness = New Thickness(1)}

    Public Sub New()
        Background = Brushes.Transparent
        Content = _Quadro
        HorizontalContentAlignment = HorizontalAlignment.Stretch
        VerticalContentAlignment = VerticalAlignment.Stretch
    End Sub

    Public Property Corner_Radius_Borda As Double
        Get
            Return _Quadro.CornerRadius.TopLeft
        End Get
        Set(value As Double)
            _Quadro.CornerRadius = New CornerRadius(value)
        End Set
    End Property

    Public Overrides Function Copiar() As JaltaRioLayoutConfiguravelItem
        Dim Copia As JaltaRioLayoutConfiguravelItem_Borda = CType(Activator.CreateInstance(Me.GetType()), JaltaRioLayoutConfiguravelItem_Borda)
        Copiar_Para(Copia)
        Copia.Content = Copia._Quadro
        Copia.Corner_Radius_Borda = Corner_Radius_Borda
        Return Copia
    End Function

End Class
