' Stand-in for TXTextControl.LoadSettings (TX Text Control): options of TextControl.Load.
Public Class LoadSettings

    Public Property PDFImportSettings As PDFImportSettings = PDFImportSettings.GenerateParagraphs

End Class
