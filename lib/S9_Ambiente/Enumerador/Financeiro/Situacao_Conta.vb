Namespace Enumerador.Financeiro

    Public Enum Situacao_Conta
        Devolvido
        Em_Aberto
        Cancelada
        Efetivada
        Efetivada_Fechada_Vencida
        SubJudice
        Cancelado
        Vencido_Cancelado_Devolvido
        Depositada
        DESCONTADO
        EM_CUSTODIA
        Aberto_Descontado
    End Enum

End Namespace
