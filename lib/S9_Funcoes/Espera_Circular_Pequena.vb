Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports System.Windows.Shapes

''' <summary>Small turning ring placed beside a field while something loads; Mostrar/Ocultar show and hide it.</summary>
Public Class Espera_Circular_Pequena
    Inherits UserControl

    Private ReadOnly _Giro As New RotateTransform

    Public Sub New()
        Content = New Ellipse With {.Width = 16, .Height = 16, .StrokeThickness = 3,
                                    .Stroke = New LinearGradientBrush(Colors.SteelBlue, Color.FromArgb(0, 70, 130, 180), 0),
                                    .RenderTransformOrigin = New Point(0.5, 0.5), .RenderTransform = _Giro}
        AddHandler IsVisibleChanged, Sub() Girar(IsVisible)
    End Sub

    Private Sub Girar(Ligado As Boolean)
        _Giro.BeginAnimation(RotateTransform.AngleProperty,
                             If(Ligado, New DoubleAnimation(0, 360, New Duration(TimeSpan.FromSeconds(1))) With {.RepeatBehavior = RepeatBehavior.Forever}, Nothing))
    End Sub

    Public Sub Mostrar()
        Visibility = Visibility.Visible
    End Sub

    Public Sub Ocultar()
        Visibility = Visibility.Collapsed
    End Sub
End Class
