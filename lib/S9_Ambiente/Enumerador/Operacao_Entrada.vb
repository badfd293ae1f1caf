Namespace Enumerador

    ' The screens name some kinds in more than one way; every name of a kind carries its code (the names
    ' after the first are at the end). Where the first name's number is also that of an exit kind a check
    ' compares without the direction, the kind takes another of its names'.
    ' The codes are text as Operacoes.Tipo keeps them: a kind without one has its number as text ("9").
    <Enumerador(GetType(String))>
    Public Enum Operacao_Entrada
        <Enumerador("DEV")> Devolucao_de_Mercadoria_de_Cliente
        Pedido_de_Compra
        Devolucao_de_Cheques = 3
        Emprestimo
        Devolucao_Consignacao = 6
        ' The save checks compare the sale's return and the fixed asset without the direction: numbers no exit kind has.
        Devolucao_Venda = 5
        Ativo_Imobilizado = 12
        Compra_Consignado = 9
        Compra = 11
        Inicial = 16
        Fracionamento
        Ordem_Servico
        Inventario
        Pre_Venda_Consignado
        Clicou_Lupa
        ' A transfer received from another branch and goods that come in free (the codes the daily finance report's boxes
        ' name), the cancellation of future-delivery items (the kind the future-delivery settings offer for it) and the
        ' cancellation of a delivery made.
        <Enumerador("TRE")> Transferencia
        <Enumerador("GRE")> Entrada_Gratis
        <Enumerador("CVE")> Baixa_Entrega
        <Enumerador("CER")> Baixa_Entrega_Realizada
        ' A purchase order (the purchase screen, the order conversion, the product stock's pending purchase orders).
        Pedido_Compra = Pedido_de_Compra
        Compras = Pedido_de_Compra
        ' A consignment or loan in (the product stock's loans, the consignment settings' new consignment).
        Consignado = Emprestimo
        Entrada_Cessao_Tecnica = Emprestimo
        ' A purchase (the consignment settings' purchase operation).
        Entrada_Compra = Compra
        ' A return of consigned goods.
        Devolucao_Consignado = Devolucao_Consignacao
        Entrada_Devolucao_Consignacao = Devolucao_Consignacao
    End Enum

End Namespace
