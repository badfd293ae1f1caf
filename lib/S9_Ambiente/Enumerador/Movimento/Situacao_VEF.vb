Namespace Enumerador.Movimento

    Public Enum Situacao_VEF
        Aberto
        Concluido
        Cancelado
    End Enum

End Namespace
