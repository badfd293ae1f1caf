''' <summary>
''' Codes kept in the data of the documents.
''' </summary>
Public Class Classe_Enumeradores

    ''' <summary>The kind of content stored in a document.</summary>
    Public Enum Tipo_Stream
        Imagem
        PDF
        RTF
    End Enum

End Class
