Namespace Enumerador

    ''' <summary>
    ''' The kinds of e-mail the system sends, each with its layouts. The code a layout is kept under is the number as
    ''' text; the numbers start at 1, since the layouts screen takes 0 for no kind chosen.
    ''' </summary>
    Public Enum Tipo_Tela_Email
        <Enumerador("1", "Cobrança")> Cobranca = 1
        <Enumerador("2", "Número Sequencial")> Num_Sequencial
        <Enumerador("3", "Envio de Cobrança")> Envio_Cobranca
        <Enumerador("4", "Financeiro")> Financeiro
        <Enumerador("5", "Cotação de Compra")> Cotacao_Compra
        <Enumerador("6", "Pedido de Compra")> Pedido_Compra
        <Enumerador("7", "E-mail")> EMAIL
        <Enumerador("8", "NFS-e")> Enviar_Email_NFSe
        <Enumerador("9", "SAT")> SAT
        <Enumerador("10", "Etiqueta de Contato")> Etiqueta_Contato
        <Enumerador("11", "DAV / OS")> DAV_OS
        <Enumerador("12", "Vendas")> Vendas
        <Enumerador("13", "Entradas")> Entradas
        <Enumerador("14", "NF-e")> NFe
        <Enumerador("15", "NFC-e")> NFCe
        <Enumerador("16", "Documentos Financeiros")> Documentos_Financeiros
        <Enumerador("17", "NF-e Autorizada")> NFE_Email_DANFE_DANFCE_AutorizadaEnviar
        <Enumerador("18", "NFC-e Autorizada")> NFCE_Email_DANFE_DANFCE_AutorizadaEnviar
        <Enumerador("19", "Encomendas")> Movimento_Encomenda
        <Enumerador("20", "Resposta de E-mail")> Resposta_Email
    End Enum

End Namespace
