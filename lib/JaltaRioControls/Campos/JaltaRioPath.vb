Imports System.Windows.Shapes

''' <summary>Figura desenhada pela geometria de Data (ícones em caminho vetorial).</summary>
Public Class JaltaRioPath
    Inherits Shape

    Public Shared ReadOnly DataProperty As DependencyProperty = DependencyProperty.Register("Data", GetType(Geometry), GetType(JaltaRioPath), New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.AffectsMeasure Or FrameworkPropertyMetadataOptions.AffectsRender))

    Public Property Data As Geometry
        Get
            Return CType(GetValue(DataProperty), Geometry)
        End Get
        Set(value As Geometry)
            SetValue(DataProperty, value)
        End Set
    End Property

    Protected Overrides ReadOnly Property DefiningGeometry As Geometry
        Get
            Return If(Data, Geometry.Empty)
        End Get
    End Property

End Class
