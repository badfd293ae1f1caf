''' <summary>What a configurable print layout prints of a movement: the movement itself (ticket) or its accounts (booklet).</summary>
Public Enum Tipos_Relatorio
    Movimento
    Tipo_Movimento_Financeiro
End Enum
