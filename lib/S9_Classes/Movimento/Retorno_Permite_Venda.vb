''' <summary>Whether a sale may go on to the card payment (TEF) and the issue of its fiscal document (Classe_Movimento.TEF_Permite_Venda).</summary>
Public Enum Retorno_Permite_Venda
    PERMITIDO
    NAO_PERMITIDO
End Enum
