Namespace Enumerador.Financeiro

    Public Enum Colunas_Minha_Lista_Manutencao
        VALOR_DEV_REC = 16
        DATA_DEV_REC
        FATURA_DUP
        BOLETO
        DESCRITIVO
        NOTA_FISCAL
        VENDEDOR
        CONTA_NUM_DOC
        GRUPO_NUMERO_CHEQUE
        PARC_NP_OR
        HISTORICO
        SITUACAO
        PARCELAMENTO
        DESCONTO_TOTAL
        DESCONTO_PERCENTUAL_VALOR
    End Enum

End Namespace
