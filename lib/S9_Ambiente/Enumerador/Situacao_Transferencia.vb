Namespace Enumerador

    Public Enum Situacao_Transferencia
        Pendente
    End Enum

End Namespace
