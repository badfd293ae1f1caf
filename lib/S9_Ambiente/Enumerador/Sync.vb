Namespace Enumerador

    Public Enum Sync
        Modulos_Sync
    End Enum

End Namespace
