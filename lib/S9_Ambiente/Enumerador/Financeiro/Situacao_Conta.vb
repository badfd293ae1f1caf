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
        ' A title discounted at a bank, under the name the write-off of discounted titles reads: the same situation the
        ' discount leaves and the return of discounted titles takes.
        Aberto_Descontado = DESCONTADO
    End Enum

End Namespace
