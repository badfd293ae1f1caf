''' <summary>
''' Codes kept in the data of the documents.
''' </summary>
Public Class Classe_Enumeradores

    ''' <summary>The kind of content stored in a document, by the number the documents store (Classe_Documentos.Tipo_Stream_Do_Arquivo).</summary>
    Public Enum Tipo_Stream
        Imagem = 9999
        PDF = 512
        RTF = 8
    End Enum

End Class
