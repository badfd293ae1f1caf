Namespace Enumerador

    ' Codes: the operation types the screens compare Operacoes.Tipo with ("VND" sale, "TRS" branch
    ' transfer, "DEV" return). The screens name some kinds in more than one way; every name of a kind
    ' carries its code (the names after the first are at the end). Where the first name's number is also
    ' that of an entry kind a check compares without the direction, the kind takes another of its names'.
    ' The codes are text as Operacoes.Tipo keeps them: a kind without one has its number as text ("24").
    <Enumerador(GetType(String))>
    Public Enum Operacao_Saida
        <Enumerador("VND")> Venda
        DAV_OS
        Pre_Venda
        Dav = 7
        Entrega_Futura = 8
        Saida_MANIFESTO = 10
        Saida_DEVCMP
        Pedido_Fornecimento = 13
        Pedido_Locacao
        Orçamento_Venda
        Consignado = 17
        RESERVADO
        <Enumerador("TRS")> Transferencia = 20
        Consignado_Aberto
        Consignado_Fechado
        Ativo_Imobilizado
        Peça_Técnica
        Venda_Consignado
        Devolucao_Consignado
        Nota_Consignado
        Nota_Fornecedor
        VENDAS_COM_ENTREGA_POSTERIOR_TEF = 30
        DEVOLUCAO_AMOSTRA_GRATIS = 32
        PEDIDO_DE_VENDA
        Tipo_3_Saida_Lancamento = 36
        Tipo_16_Saida_Cupom
        Condicional_de_Saída = 39
        Comanda = 41
        Nota_SAT
        Notinha_Modelo_Assuc_Futebol
        VENDA_PRODUTO_FATURAMENTO
        NOTA_SERVICO_MODELO_24
        CUPOM_SERVICO_MODELO_24
        CUPOM_FISCAL = 49
        Envio_Manutencao
        Fracionamento
        Inventario
        Ordem_Servico
        Emissao_de_Nota
        Nota_Servico_de_Energia_Eletrica
        NOTA_SERVICO_DE_AGUA_POTAVEL
        Devolucao_de_Nota
        SAIDA_AJUSTE_ESTOQUE = 59
        Nota_Servico_Fiscal_Eletronica = 64
        Nota_Servico_Fiscal_Normal
        SAT
        Devolucao_Venda_ECF
        Devolucao_Cliente_ECF
        <Enumerador("DEV")> Devolucao
        Receber
        Clicou_Lupa = 72
        Venda_Balcao
        Remessas_Revenda
        Remessas_Consig
        Vendas_Exterior
        Industrializacao
        ' The delivery of future-delivery items (the kind the future-delivery settings offer for it).
        <Enumerador("EVF")> Entrega_VEF
        ' A sale (the sale screens, the consignment settings' sale operation, the movement links' sale, the copy's type 0).
        <Enumerador("VND")> Saida_Venda = Venda
        <Enumerador("VND")> MOVIMENTO_VENDA = Venda
        <Enumerador("VND")> Tipo_0_Saida = Venda
        ' A DAV-OS (the offline check names DAV, DAV-OS and pre-sale by Venda_DAV, Vale_Cupom and Pre_Venda).
        Vale_Cupom = DAV_OS
        ' A pre-sale (PV: the fiscal screens' "Pré-Vendas", the branch's PV value limit).
        PV = Pre_Venda
        Saida_PV = Pre_Venda
        ' A DAV (the fiscal screens' "DAV / DAV-OS" beside DAV_OS).
        PV_TEF = Dav
        DAV_ECF = Dav
        Venda_DAV = Dav
        ' A quote (the sale screens' "não é um orçamento").
        Orcamento = Orçamento_Venda
        Tipo_9_Saida_Orcamento = Orçamento_Venda
        ' A sales order (the delivery's "Pedido de Venda", the product stock's pending sales orders).
        Pedido_Venda = PEDIDO_DE_VENDA
        Pedido = PEDIDO_DE_VENDA
        Vendas = PEDIDO_DE_VENDA
        ' A consignment or loan out (the product stock's loans, the consignment settings' new consignment).
        Saida_Consignacao = Consignado
        Saida_Cessao_Tecnica = Consignado
        Emprestimo = Consignado
        ' A reservation (the sale screens' "não é uma reserva").
        Reserva = RESERVADO
        ' A return to the supplier (DEVCMP: devolução de compra).
        SAIDA_DEVOLUCAO_FORNECEDOR = Saida_DEVCMP
        ' A return of consigned goods.
        DEVOLUCAO_CONSIGNACAO = Devolucao_Consignado
        Saida_Devolucao_Consignacao = Devolucao_Consignado
        ' A customer's return (the copy's type 14).
        <Enumerador("DEV")> Tipo_14_Saida_Devolucao_Cliente = Devolucao
    End Enum

End Namespace
