Namespace Enumerador.SAT

    Public Enum Tipo_Rede_Sat
        Ethernet
        Wifi
    End Enum

End Namespace
