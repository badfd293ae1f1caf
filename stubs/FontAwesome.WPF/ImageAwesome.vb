Imports System.Globalization

' Stand-in for FontAwesome.WPF.ImageAwesome: an image of the icon Icon drawn in the Foreground brush. The icon font is
' not shipped: each icon is drawn from the Unicode symbol of the same meaning in the system's symbol font.
Public Class ImageAwesome
    Inherits Image

    Public Shared ReadOnly IconProperty As DependencyProperty = DependencyProperty.Register("Icon", GetType(FontAwesomeIcon), GetType(ImageAwesome), New PropertyMetadata(FontAwesomeIcon.None, AddressOf Desenhar))
    Public Shared ReadOnly ForegroundProperty As DependencyProperty = DependencyProperty.Register("Foreground", GetType(Brush), GetType(ImageAwesome), New PropertyMetadata(Brushes.Black, AddressOf Desenhar))

    Public Property Icon As FontAwesomeIcon
        Get
            Return CType(GetValue(IconProperty), FontAwesomeIcon)
        End Get
        Set(value As FontAwesomeIcon)
            SetValue(IconProperty, value)
        End Set
    End Property

    Public Property Foreground As Brush
        Get
            Return CType(GetValue(ForegroundProperty), Brush)
        End Get
        Set(value As Brush)
            SetValue(ForegroundProperty, value)
        End Set
    End Property

    Private Shared Function Simbolo(Icone As FontAwesomeIcon) As String
        Select Case Icone
            Case FontAwesomeIcon.Print
                Return ChrW(&H2399)
            Case FontAwesomeIcon.Email
                Return ChrW(&H2709)
            Case Else
                Return ""
        End Select
    End Function

    Private Shared Sub Desenhar(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim Imagem = DirectCast(d, ImageAwesome)
        Dim Texto = Simbolo(Imagem.Icon)
        If Texto = "" Then
            Imagem.Source = Nothing
            Exit Sub
        End If
        Dim Formatado As New FormattedText(Texto, CultureInfo.InvariantCulture, FlowDirection.LeftToRight,
                                           New Typeface("Segoe UI Symbol"), 100, Imagem.Foreground, 1.0)
        Dim Desenho As New GeometryDrawing(Imagem.Foreground, Nothing, Formatado.BuildGeometry(New Point(0, 0)))
        Dim Fonte As New DrawingImage(Desenho)
        Fonte.Freeze()
        Imagem.Source = Fonte
    End Sub

End Class
