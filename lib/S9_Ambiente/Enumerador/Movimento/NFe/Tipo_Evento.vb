Namespace Enumerador.Movimento.NFe

    Public Enum Tipo_Evento
        Cancelamento
        Correcao
        Emissao_Carta
        Manifestacao_Ciencia_da_Operacao
        Ciencia_da_Operação
    End Enum

End Namespace
