Partial Public Module Ambiente

    ''' <summary>The 27 states (UF) of Brazil, by their abbreviations.</summary>
    Public ReadOnly Estados_Brasil As String() = {"AC", "AL", "AM", "AP", "BA", "CE", "DF", "ES", "GO", "MA", "MG", "MS", "MT", "PA", "PB", "PE",
                                                  "PI", "PR", "RJ", "RN", "RO", "RR", "RS", "SC", "SE", "SP", "TO"}

End Module
