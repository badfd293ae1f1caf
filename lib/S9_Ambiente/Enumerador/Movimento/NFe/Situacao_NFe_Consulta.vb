Namespace Enumerador.Movimento.NFe

    Public Enum Situacao_NFe_Consulta
        Cancelada
    End Enum

End Namespace
