Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Media.Imaging

''' <summary>Pictures of the program's own screens.</summary>
Public Class Bitmap_Controls

    ''' <summary>A picture of the element as it is drawn now, at its drawn size.</summary>
    Public Shared Function Print_Bitmap(Elemento As DependencyObject) As BitmapSource
        Dim Visual = CType(Elemento, UIElement)
        Dim Imagem As New RenderTargetBitmap(CInt(Math.Ceiling(Visual.RenderSize.Width)), CInt(Math.Ceiling(Visual.RenderSize.Height)),
                                             96, 96, PixelFormats.Pbgra32)
        Imagem.Render(Visual)
        Imagem.Freeze()
        Return Imagem
    End Function

End Class
