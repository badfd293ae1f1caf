Namespace Enumerador.Movimento.NFe

    Public Enum Situacao_Manifestacao_Consulta
        Confirmação_da_Operação = 1
        Operação_não_Realizada = 3
        Nao_Conhecida_ou_Nao_Realizada = 0
        Desconhecimento = 2
    End Enum

End Namespace
