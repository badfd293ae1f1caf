Namespace Enumerador.Movimento

    Public Enum Situacao_Expedicao
        Nao_Definido
        ALiberar
        Liberado
        Pendente
        Conferido
        NENHUMA
        INICIAR_VEICULO
        CARREGAR_CAMINHAO
    End Enum

End Namespace
