''' <summary>
''' Declares an empty class with no members here.
''' </summary>
Class UC_Movimento_Documentos_Fiscais_Referenciadas

End Class
