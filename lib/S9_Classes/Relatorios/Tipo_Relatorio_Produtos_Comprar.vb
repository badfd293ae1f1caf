''' <summary>The kind of the report of the products to buy (the ids of the screen's kind box).</summary>
Public Enum Tipo_Relatorio_Produtos_Comprar
    Sintetico = 1
    Analitico = 2
End Enum
