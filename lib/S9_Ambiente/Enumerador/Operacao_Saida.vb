Namespace Enumerador

    ' Codes: the operation types the screens compare Operacoes.Tipo with ("VND" sale, "TRS" branch
    ' transfer, "DEV" return).
    Public Enum Operacao_Saida
        <Enumerador("VND")> Venda
        DAV_OS
        Pre_Venda
        Dav
        PV_TEF
        PV
        Orcamento
        DAV_ECF
        Entrega_Futura
        Pedido_Venda
        Saida_MANIFESTO
        Saida_DEVCMP
        Saida_PV
        Pedido_Fornecimento
        Pedido_Locacao
        Orçamento_Venda
        Tipo_9_Saida_Orcamento
        Consignado
        RESERVADO
        Reserva
        <Enumerador("TRS")> Transferencia
        Consignado_Aberto
        Consignado_Fechado
        Ativo_Imobilizado
        Peça_Técnica
        Venda_Consignado
        Devolucao_Consignado
        Nota_Consignado
        Nota_Fornecedor
        MOVIMENTO_VENDA
        VENDAS_COM_ENTREGA_POSTERIOR_TEF
        DEVOLUCAO_CONSIGNACAO
        DEVOLUCAO_AMOSTRA_GRATIS
        PEDIDO_DE_VENDA
        Tipo_0_Saida
        Tipo_14_Saida_Devolucao_Cliente
        Tipo_3_Saida_Lancamento
        Tipo_16_Saida_Cupom
        Emprestimo
        Condicional_de_Saída
        Pedido
        Comanda
        Nota_SAT
        Notinha_Modelo_Assuc_Futebol
        VENDA_PRODUTO_FATURAMENTO
        NOTA_SERVICO_MODELO_24
        CUPOM_SERVICO_MODELO_24
        Vale_Cupom
        Venda_DAV
        CUPOM_FISCAL
        Envio_Manutencao
        Fracionamento
        Inventario
        Ordem_Servico
        Emissao_de_Nota
        Nota_Servico_de_Energia_Eletrica
        NOTA_SERVICO_DE_AGUA_POTAVEL
        Devolucao_de_Nota
        SAIDA_DEVOLUCAO_FORNECEDOR
        SAIDA_AJUSTE_ESTOQUE
        Saida_Consignacao
        Saida_Venda
        Saida_Cessao_Tecnica
        Saida_Devolucao_Consignacao
        Nota_Servico_Fiscal_Eletronica
        Nota_Servico_Fiscal_Normal
        SAT
        Devolucao_Venda_ECF
        Devolucao_Cliente_ECF
        <Enumerador("DEV")> Devolucao
        Receber
        Vendas
        Clicou_Lupa
        Venda_Balcao
        Remessas_Revenda
        Remessas_Consig
        Vendas_Exterior
        Industrializacao
    End Enum

End Namespace
