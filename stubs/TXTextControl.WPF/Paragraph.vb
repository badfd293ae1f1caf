' Stand-in for TXTextControl.Paragraph (TX Text Control): one paragraph of a TextControl's document.
Public Class Paragraph

    Friend Sub New(Paragrafo As System.Windows.Documents.Paragraph)
        Format = New ParagraphFormat(Paragrafo)
    End Sub

    Public ReadOnly Property Format As ParagraphFormat

End Class
