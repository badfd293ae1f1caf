Namespace Enumerador

    Public Enum Tipo_Tela_Email
        Cobranca
        Num_Sequencial
        Envio_Cobranca
        Financeiro
        Cotacao_Compra
        Pedido_Compra
        EMAIL
        Enviar_Email_NFSe
        SAT
        Etiqueta_Contato
        DAV_OS
        Vendas
        Entradas
        NFe
        NFCe
        Documentos_Financeiros
        NFE_Email_DANFE_DANFCE_AutorizadaEnviar
        NFCE_Email_DANFE_DANFCE_AutorizadaEnviar
        Movimento_Encomenda
        Resposta_Email
    End Enum

End Namespace
