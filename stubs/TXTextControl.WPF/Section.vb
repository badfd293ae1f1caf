' Stand-in for TXTextControl.Section (TX Text Control): a section of a TextControl's document and its page layout.
Public Class Section

    Friend Sub New(Numero As Integer)
        Number = Numero
    End Sub

    Public ReadOnly Property Number As Integer

    Public ReadOnly Property Format As New SectionFormat

End Class
