Namespace Enumerador.Movimento.NFe

    ' The published situation of an NF-e in the recipient query (3 = cancelled).
    Public Enum Situacao_NFe_Consulta
        Cancelada = 3
    End Enum

End Namespace
