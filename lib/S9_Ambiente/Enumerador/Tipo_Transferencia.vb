Namespace Enumerador

    Public Enum Tipo_Transferencia
        Filial
        Entrada
    End Enum

End Namespace
