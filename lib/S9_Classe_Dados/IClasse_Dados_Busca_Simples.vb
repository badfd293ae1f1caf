''' <summary>
''' A data class that the simple search screen can drive: it searches for a typed text.
''' </summary>
Public Interface IClasse_Dados_Busca_Simples

    ''' <summary>Searches the rows matching the text (an empty text lists them all).</summary>
    Sub Pesquisar(Texto As String)

End Interface
