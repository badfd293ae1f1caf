''' <summary>The layout a report screen prints with: the original one or the second version (V2).</summary>
Public Enum Impressao_Relatorio
    Original
    V2
End Enum
