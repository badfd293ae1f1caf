Namespace Enumerador.Sync

    <Flags>
    Public Enum Modulos_Sync
        NFe = 1
        NFCe = 2
    End Enum

End Namespace
