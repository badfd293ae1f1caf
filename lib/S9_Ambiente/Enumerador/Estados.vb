Namespace Enumerador

    Public Enum Estados
        EMITINDO_RZ
        Exterior
        EMITINDO_LX
    End Enum

End Namespace
