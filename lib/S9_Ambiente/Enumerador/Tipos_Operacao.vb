Namespace Enumerador

    Public Enum Tipos_Operacao
        Saida
        Entrada
        Padrao
        inclusao
        Nenhum
        Acabado
        VENDA
        COMPRA
        Nulo
        Saída
        Notas_Fiscais
        Compras
        Vendas
    End Enum

End Namespace
