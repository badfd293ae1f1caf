''' <summary>The vouchers the employees' vouchers report lists (the screen's kind box, in this order).</summary>
Public Enum Tipo_Vale_Relatorio
    Todos
    Em_Aberto
    Baixados
End Enum
