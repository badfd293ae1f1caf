Namespace Enumerador.Movimento.NFe

    Public Enum Tipo_XML
        Distribuicao
        Suporte
        Distribuicao_Cancelamento
        XML_Suporte
        XML_Distribuicao
        XML_Distribuicao_Cancelamento
        XML_Distribuicao_Carta_Correcao
    End Enum

End Namespace
