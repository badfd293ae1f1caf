Namespace Enumerador.SAT

    Public Enum Tipo_Lan_Sat
        DHCP
        IP_Fixo
    End Enum

End Namespace
