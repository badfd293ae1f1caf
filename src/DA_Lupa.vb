Namespace Icons

    ''' <summary>The magnifier icon of the search buttons: a lens and its handle, drawn to the size given.</summary>
    Public Class DA_Lupa
        Inherits Viewbox

        Public Sub New()
            Child = New Shapes.Path With {
                .Data = Geometry.Parse("M 13,2 A 11,11 0 1 1 12.99,2 Z M 13,6 A 7,7 0 1 0 13.01,6 Z M 20,21 L 23,18 L 32,27 L 29,30 Z"),
                .Fill = Brushes.DimGray,
                .Stretch = Stretch.Uniform}
        End Sub

    End Class

End Namespace
