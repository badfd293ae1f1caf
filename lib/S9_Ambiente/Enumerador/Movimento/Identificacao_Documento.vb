Namespace Enumerador.Movimento

    ''' <summary>The fiscal document a screen works on; NFCe is 1, the value the service status screen reads as NFC-e.</summary>
    Public Enum Identificacao_Documento
        NFe
        NFCe
        Nota_Fiscal
        Desconhecido
        NFSe
        Saida
        Cupom_Fiscal
        Nota_ao_Consumidor
        Area_Administrativa_ADM
        Complementar
        NFC_e
        Nota_Fiscal_Servico
        FISCAL_NFCE
    End Enum

End Namespace
