Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

''' <summary>
''' The side band of a settings screen: placed over the screen's root grid, it fills the left margin the
''' settings content leaves free with the band and its vertical title, and lets the clicks pass to the content.
''' </summary>
Public Class Controle_Grid_Configuracoes
    Inherits Grid

    Public Sub New()
        HorizontalAlignment = HorizontalAlignment.Left
        VerticalAlignment = VerticalAlignment.Stretch
        Width = 40
        IsHitTestVisible = False
        Background = New SolidColorBrush(Color.FromArgb(&H20, &H80, &H80, &H80))

        Dim Titulo As New TextBlock With {.Text = "Configurações", .FontSize = 16, .Foreground = Brushes.Gray,
                                          .HorizontalAlignment = HorizontalAlignment.Center, .VerticalAlignment = VerticalAlignment.Top,
                                          .Margin = New Thickness(0, 10, 0, 0), .LayoutTransform = New RotateTransform(-90)}
        Children.Add(Titulo)
    End Sub
End Class
