Namespace Enumerador.Movimento

    Public Enum Finalidade_NFe
        NF_Devolucao = 4
        NFE_AJUSTE = 3
        NFE_REFERENCIADA = 2
    End Enum

End Namespace
