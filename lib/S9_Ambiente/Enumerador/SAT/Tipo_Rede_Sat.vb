Namespace Enumerador.SAT

    ' Codes: the values of the SAT network configuration (published SAT specification).
    Public Enum Tipo_Rede_Sat
        <Enumerador("ETHE")> Ethernet
        <Enumerador("WIFI")> Wifi
    End Enum

End Namespace
