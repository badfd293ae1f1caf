' Stand-in for TXTextControl.ParagraphCollection (TX Text Control): the paragraphs of a TextControl's document, in
' reading order (paragraphs inside lists and tables included).
Public Class ParagraphCollection
    Implements IEnumerable(Of Paragraph)

    Private ReadOnly _Documento As FlowDocument

    Friend Sub New(Documento As FlowDocument)
        _Documento = Documento
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return Paragrafos().Count()
        End Get
    End Property

    Private Function Paragrafos() As IEnumerable(Of System.Windows.Documents.Paragraph)
        Return Percorrer(_Documento.Blocks)
    End Function

    Private Shared Iterator Function Percorrer(Blocos As IEnumerable(Of Block)) As IEnumerable(Of System.Windows.Documents.Paragraph)
        For Each Bloco In Blocos
            If TypeOf Bloco Is System.Windows.Documents.Paragraph Then
                Yield DirectCast(Bloco, System.Windows.Documents.Paragraph)
            ElseIf TypeOf Bloco Is System.Windows.Documents.Section Then
                For Each P In Percorrer(DirectCast(Bloco, System.Windows.Documents.Section).Blocks)
                    Yield P
                Next
            ElseIf TypeOf Bloco Is System.Windows.Documents.List Then
                For Each Item In DirectCast(Bloco, System.Windows.Documents.List).ListItems
                    For Each P In Percorrer(Item.Blocks)
                        Yield P
                    Next
                Next
            ElseIf TypeOf Bloco Is Table Then
                For Each Grupo In DirectCast(Bloco, Table).RowGroups
                    For Each Linha In Grupo.Rows
                        For Each Celula In Linha.Cells
                            For Each P In Percorrer(Celula.Blocks)
                                Yield P
                            Next
                        Next
                    Next
                Next
            End If
        Next
    End Function

    Public Function GetEnumerator() As IEnumerator(Of Paragraph) Implements IEnumerable(Of Paragraph).GetEnumerator
        Return Paragrafos().Select(Function(P) New Paragraph(P)).ToList().GetEnumerator()
    End Function

    Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
        Return GetEnumerator()
    End Function

End Class
