Imports System.Windows.Media.Imaging

' Stand-in for TXTextControl.Page (TX Text Control): one printed page of a TextControl's document (TextControl.GetPages),
' the number of the section it belongs to, and its picture (GetImage).
Public Class Page

    ''' <summary>What GetImage draws: the page as it is seen (text, pictures, white paper).</summary>
    Public Enum PageContent
        Visible = 1
    End Enum

    Private ReadOnly _Paginador As DocumentPaginator
    Private ReadOnly _Indice As Integer

    Friend Sub New(Paginador As DocumentPaginator, Indice As Integer, Secao As Integer)
        _Paginador = Paginador
        _Indice = Indice
        Section = Secao
    End Sub

    Public ReadOnly Property Section As Integer

    Public ReadOnly Property Number As Integer
        Get
            Return _Indice + 1
        End Get
    End Property

    ''' <summary>Draws the page on white paper at the given resolution in dots per inch.</summary>
    Public Function GetImage(Resolucao As Integer, Conteudo As PageContent) As System.Drawing.Bitmap
        Dim Pagina = _Paginador.GetPage(_Indice)
        Dim Tamanho = Pagina.Size
        Dim Largura = CInt(Math.Ceiling(Tamanho.Width * Resolucao / 96))
        Dim Altura = CInt(Math.Ceiling(Tamanho.Height * Resolucao / 96))

        Dim Papel As New DrawingVisual()
        Using Desenho = Papel.RenderOpen()
            Desenho.DrawRectangle(Brushes.White, Nothing, New Rect(Tamanho))
        End Using
        Dim Quadro As New RenderTargetBitmap(Largura, Altura, Resolucao, Resolucao, PixelFormats.Pbgra32)
        Quadro.Render(Papel)
        Quadro.Render(Pagina.Visual)

        Dim Codificador As New PngBitmapEncoder()
        Codificador.Frames.Add(BitmapFrame.Create(Quadro))
        Using Memoria As New IO.MemoryStream()
            Codificador.Save(Memoria)
            Memoria.Position = 0
            Using Lida As New System.Drawing.Bitmap(Memoria)
                Dim Imagem As New System.Drawing.Bitmap(Lida)
                Imagem.SetResolution(Resolucao, Resolucao)
                Return Imagem
            End Using
        End Using
    End Function

End Class
