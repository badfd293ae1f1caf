Namespace Enumerador.Movimento

    Public Enum Identificacao_Documento
        NFCe
        NFe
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
