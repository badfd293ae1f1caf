Namespace Enumerador

    Public Enum Tipos_Operacao
        <Enumerador("S", "Saida")> Saida = 0
        <Enumerador("E", "Entrada")> Entrada = 1
        Padrao = 2
        inclusao
        Nenhum
        Acabado
        VENDA
        COMPRA
        Nulo
        <Enumerador("S", "Saida")> Saída = Saida
        Notas_Fiscais = 10
        Compras
        Vendas
    End Enum

End Namespace
