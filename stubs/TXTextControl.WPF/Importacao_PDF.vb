Imports UglyToad.PdfPig
Imports UglyToad.PdfPig.DocumentLayoutAnalysis.PageSegmenter

' Part of the stand-in for TX Text Control: reads the text of a PDF into a WPF document for reading, each page starting
' a new printed page, as one paragraph per line (GenerateLines) or per block of lines (otherwise).
Friend NotInheritable Class Importacao_PDF

    Private Sub New()
    End Sub

    Friend Shared Function Para_Documento(Dados As Byte(), Configuracao As PDFImportSettings) As FlowDocument
        Dim Documento As New FlowDocument()
        Using Pdf = PdfDocument.Open(Dados)
            For Each Pagina In Pdf.GetPages()
                Dim Primeiro = True
                Dim Palavras = Pagina.GetWords().ToList()
                For Each Bloco In DocstrumBoundingBoxes.Instance.GetBlocks(Palavras)
                    Dim Textos As IEnumerable(Of String)
                    If Configuracao.HasFlag(PDFImportSettings.GenerateLines) AndAlso Not Configuracao.HasFlag(PDFImportSettings.GenerateParagraphs) Then
                        Textos = Bloco.TextLines.Select(Function(L) L.Text)
                    Else
                        Textos = {String.Join(" ", Bloco.TextLines.Select(Function(L) L.Text))}
                    End If
                    For Each Texto In Textos
                        Dim Paragrafo As New System.Windows.Documents.Paragraph(New Run(Texto)) With {.BreakPageBefore = Primeiro AndAlso Pagina.Number > 1}
                        If Configuracao.HasFlag(PDFImportSettings.GenerateLines) Then Paragrafo.Margin = New Thickness(0)
                        Documento.Blocks.Add(Paragrafo)
                        Primeiro = False
                    Next
                Next
                If Primeiro Then Documento.Blocks.Add(New System.Windows.Documents.Paragraph() With {.BreakPageBefore = Pagina.Number > 1})
            Next
        End Using
        Return Documento
    End Function

End Class
