' Stand-in for TXTextControl.PDFImportSettings (TX Text Control): how the text of a PDF is laid into the document when
' it is loaded: a paragraph per line, a paragraph per block of lines, or each block as its own frame of text.
<Flags>
Public Enum PDFImportSettings
    GenerateLines = 1
    GenerateParagraphs = 2
    GenerateTextFrames = 4
End Enum
