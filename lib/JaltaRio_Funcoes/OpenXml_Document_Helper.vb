Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet

Public Module OpenXml_Document_Helper

    ''' <summary>
    ''' Creates the spreadsheet file Caminho with an empty workbook (no sheets yet); the grids add
    ''' their sheets, and the caller saves and closes it.
    ''' </summary>
    Public Function Criar_SpreadSheet(Caminho As String) As SpreadsheetDocument
        Dim Documento = SpreadsheetDocument.Create(Caminho, DocumentFormat.OpenXml.SpreadsheetDocumentType.Workbook)
        Dim Parte_Workbook = Documento.AddWorkbookPart()
        Parte_Workbook.Workbook = New Workbook()
        Parte_Workbook.Workbook.AppendChild(New Sheets())
        Return Documento
    End Function

End Module
