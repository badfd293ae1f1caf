Namespace Enumerador.SAT

    ' Codes: the values of the SAT network configuration (published SAT specification).
    Public Enum Tipo_Lan_Sat
        <Enumerador("DHCP")> DHCP
        <Enumerador("IPFIX")> IP_Fixo
    End Enum

End Namespace
