' Stand-in for TXTextControl.SectionCollection (TX Text Control): the sections of a TextControl's document, numbered
' from 1. A document here is one section.
Public Class SectionCollection
    Implements IEnumerable(Of Section)

    Private ReadOnly _Secoes As New List(Of Section) From {New Section(1)}

    Public ReadOnly Property Count As Integer
        Get
            Return _Secoes.Count
        End Get
    End Property

    Default Public ReadOnly Property Item(Numero As Integer) As Section
        Get
            Return _Secoes(Numero - 1)
        End Get
    End Property

    Public Function GetEnumerator() As IEnumerator(Of Section) Implements IEnumerable(Of Section).GetEnumerator
        Return _Secoes.GetEnumerator()
    End Function

    Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
        Return GetEnumerator()
    End Function

End Class
