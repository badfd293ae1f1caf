Namespace Enumerador

    Public Enum Situacao_Transferencia
        Pendente
        Efetivada
    End Enum

End Namespace
