Namespace Enumerador

    ' The origins whose goods carry an FCI (import content): the published codes 3, 5 and 8.
    Public Enum Origem_Mercadoria
        Mercadoria_Pos_Importacao_CE = 3
        Mercadoria_Pos_Importacao_Adicao_de_CE = 5
        Mercadoria_Pos_Importacao_PI = 8
        MERCADORIA_NAC_OUTRAS = 3
        MERCADORIA_IMPORTADA_ADQUIRIDA_MERCADO_INTERNO_OUTRAS = 5
        MERCADORIA_IMPORTADA_ADQUIRIDA_MERCADO_INTERNO_OUTRAS2 = 8
    End Enum

End Namespace
