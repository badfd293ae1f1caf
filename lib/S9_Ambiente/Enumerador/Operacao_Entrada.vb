Namespace Enumerador

    Public Enum Operacao_Entrada
        <Enumerador("DEV")> Devolucao_de_Mercadoria_de_Cliente
        Pedido_de_Compra
        Consignado
        Devolucao_de_Cheques
        Emprestimo
        ' The purchase screen and the order conversion name the purchase order in two ways; both carry one code.
        Pedido_Compra = Pedido_de_Compra
        Devolucao_Consignacao = 6
        Devolucao_Venda
        Ativo_Imobilizado
        Compra_Consignado
        Devolucao_Consignado
        Compra
        Entrada_Compra
        Entrada_Cessao_Tecnica
        Entrada_Devolucao_Consignacao
        Compras
        Inicial
        Fracionamento
        Ordem_Servico
        Inventario
        Pre_Venda_Consignado
        Clicou_Lupa
    End Enum

End Namespace
