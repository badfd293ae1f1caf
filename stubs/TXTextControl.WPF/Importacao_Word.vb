Imports System.IO.Packaging
Imports System.Xml.Linq

' Part of the stand-in for TX Text Control: reads a Word document (.docx) into a WPF document: its paragraphs with
' bold, italic and underlined runs, tabs and line breaks.
Friend NotInheritable Class Importacao_Word

    Private Shared ReadOnly W As XNamespace = "http://schemas.openxmlformats.org/wordprocessingml/2006/main"

    Private Sub New()
    End Sub

    Friend Shared Function Para_Documento(Dados As Byte()) As FlowDocument
        Dim Documento As New FlowDocument()
        Using Memoria As New IO.MemoryStream(Dados), Pacote = Package.Open(Memoria, IO.FileMode.Open, IO.FileAccess.Read)
            Dim Parte = Pacote.GetPart(New Uri("/word/document.xml", UriKind.Relative))
            Dim Xml As XDocument
            Using Leitura = Parte.GetStream()
                Xml = XDocument.Load(Leitura)
            End Using
            For Each P In Xml.Descendants(W + "p")
                Dim Paragrafo As New System.Windows.Documents.Paragraph()
                Select Case CStr(P.Element(W + "pPr")?.Element(W + "jc")?.Attribute(W + "val"))
                    Case "center" : Paragrafo.TextAlignment = TextAlignment.Center
                    Case "right", "end" : Paragrafo.TextAlignment = TextAlignment.Right
                    Case "both" : Paragrafo.TextAlignment = TextAlignment.Justify
                End Select
                For Each R In P.Descendants(W + "r")
                    Dim Formato = R.Element(W + "rPr")
                    For Each Parte_Texto In R.Elements()
                        Dim Elemento As Inline = Nothing
                        If Parte_Texto.Name = W + "t" Then
                            Elemento = New Run(Parte_Texto.Value)
                        ElseIf Parte_Texto.Name = W + "tab" Then
                            Elemento = New Run(vbTab)
                        ElseIf Parte_Texto.Name = W + "br" OrElse Parte_Texto.Name = W + "cr" Then
                            Elemento = New LineBreak()
                        End If
                        If Elemento Is Nothing Then Continue For
                        If Ligado(Formato, "b") Then Elemento.FontWeight = FontWeights.Bold
                        If Ligado(Formato, "i") Then Elemento.FontStyle = FontStyles.Italic
                        If Formato?.Element(W + "u") IsNot Nothing AndAlso CStr(Formato.Element(W + "u").Attribute(W + "val")) <> "none" Then Elemento.TextDecorations = TextDecorations.Underline
                        Paragrafo.Inlines.Add(Elemento)
                    Next
                Next
                Documento.Blocks.Add(Paragrafo)
            Next
        End Using
        Return Documento
    End Function

    ''' <summary>A run property such as w:b is on unless its value says false.</summary>
    Private Shared Function Ligado(Formato As XElement, Nome As String) As Boolean
        Dim Propriedade = Formato?.Element(W + Nome)
        If Propriedade Is Nothing Then Return False
        Dim Valor = CStr(Propriedade.Attribute(W + "val"))
        Return Valor Is Nothing OrElse (Valor <> "0" AndAlso Valor <> "false")
    End Function

End Class
