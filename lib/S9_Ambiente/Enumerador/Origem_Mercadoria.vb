Namespace Enumerador

    Public Enum Origem_Mercadoria
        Mercadoria_Pos_Importacao_CE
        Mercadoria_Pos_Importacao_Adicao_de_CE
        Mercadoria_Pos_Importacao_PI
        MERCADORIA_NAC_OUTRAS
        MERCADORIA_IMPORTADA_ADQUIRIDA_MERCADO_INTERNO_OUTRAS
        MERCADORIA_IMPORTADA_ADQUIRIDA_MERCADO_INTERNO_OUTRAS2
    End Enum

End Namespace
