''' <summary>The order of the report of the products without movement.</summary>
Public Enum Ordem_Produtos_Sem_Movimentacao
    Descricao
    Codigo
    Estoque
End Enum
