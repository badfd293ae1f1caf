Namespace Enumerador.Movimento.NFe

    ' The published NF-e event type codes.
    Public Enum Tipo_Evento
        Cancelamento = 110111
        Correcao = 110110
        Emissao_Carta = 110110
        Manifestacao_Ciencia_da_Operacao = 210210
        Ciencia_da_Operação = 210210
        Confirmacao_da_Operacao = 210200
        Desconhecimento_da_Operacao = 210220
        Operacao_nao_Realizada = 210240
    End Enum

End Namespace
