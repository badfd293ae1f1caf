''' <summary>Which purchase orders the report lists (the screen's kind box, its items numbered from 1).</summary>
Public Enum Tipo_Pedidos_Entrada_Relatorio
    Pendentes = 1
    Recebidos = 2
    Todos = 3
End Enum
