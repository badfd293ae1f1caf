''' <summary>How the report of the products' last purchases lists them (the screen's kind box, in this order).</summary>
Public Enum Tipo_Ultima_Compra_Relatorio
    Por_Produto
    Por_Fornecedor
    Por_Data
End Enum
