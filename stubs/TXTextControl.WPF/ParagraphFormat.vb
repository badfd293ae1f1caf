' Stand-in for TXTextControl.ParagraphFormat (TX Text Control): the spacing above and below a paragraph, in twips.
Public Class ParagraphFormat

    Private Const Twips_Por_Pixel As Double = 15

    Private ReadOnly _Paragrafo As System.Windows.Documents.Paragraph

    Friend Sub New(Paragrafo As System.Windows.Documents.Paragraph)
        _Paragrafo = Paragrafo
    End Sub

    Public Property TopDistance As Integer
        Get
            Return CInt(Margem().Top * Twips_Por_Pixel)
        End Get
        Set(value As Integer)
            Dim M = Margem()
            _Paragrafo.Margin = New Thickness(M.Left, value / Twips_Por_Pixel, M.Right, M.Bottom)
        End Set
    End Property

    Public Property BottomDistance As Integer
        Get
            Return CInt(Margem().Bottom * Twips_Por_Pixel)
        End Get
        Set(value As Integer)
            Dim M = Margem()
            _Paragrafo.Margin = New Thickness(M.Left, M.Top, M.Right, value / Twips_Por_Pixel)
        End Set
    End Property

    ''' <summary>The paragraph's margin; an automatic margin (one line) counts as the font's line height.</summary>
    Private Function Margem() As Thickness
        Dim M = _Paragrafo.Margin
        Dim Linha = _Paragrafo.FontSize
        Return New Thickness(If(Double.IsNaN(M.Left), 0, M.Left), If(Double.IsNaN(M.Top), Linha, M.Top),
                             If(Double.IsNaN(M.Right), 0, M.Right), If(Double.IsNaN(M.Bottom), Linha, M.Bottom))
    End Function

End Class
