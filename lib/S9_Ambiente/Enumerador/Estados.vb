Namespace Enumerador

    Public Enum Estados
        EMITINDO_RZ
        <Enumerador("EX")> Exterior
        EMITINDO_LX
    End Enum

End Namespace
