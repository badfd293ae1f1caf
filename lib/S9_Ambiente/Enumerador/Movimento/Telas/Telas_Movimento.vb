Namespace Enumerador.Movimento.Telas

    Public Enum Telas_Movimento
        Saida_PV
        Movimento_Saida
        Saida
        Saida_1
        Saida_2
        Saida_3
        Entrada
        Saida_ECF
        Saida_NFCe
        Entradas
        SAIDA_ESPECIFICA
        Saida_Servico
        Saida_Completa
        Pre_Venda
        Pedido_Venda_Servicos
        Venda_Ecf
        Saida_Pdv
        NotaConsumidor_Saida
        VENDA
        Movimento_Venda_Rapida
        Movimento_Saida_TELA_1
        Movimento_Saida_TELA_2
        Movimento_Saida_TELA_3
        Reserva_Quarto_Checkout
        Reserva_Quarto_Suite
        Saida_Transportadora
        Nota_Servico_Fiscal
        Pre_Venda_Fiscal
        Venda_Fiscal
        Pedido_Saida
        Play_FechaFlash
        Cupom_Fiscal
        Ecf
        Saida_Fiscal
        PreVenda_Fiscal
        Painel_Consulta_Producao
        NFCE
        PADRAO
        Tela_Saida_NFCe_Fiscal
        SPED_Consultar
        Troca
    End Enum

End Namespace
