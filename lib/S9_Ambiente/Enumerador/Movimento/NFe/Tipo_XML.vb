Namespace Enumerador.Movimento.NFe

    Public Enum Tipo_XML
        Distribuicao
        Suporte
        Distribuicao_Cancelamento
    End Enum

End Namespace
