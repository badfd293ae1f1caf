Namespace Enumerador.SAT

    ' Codes: the values of the SAT network configuration (published SAT specification).
    Public Enum Tipo_Seguranca_Rede_Sem_Fio_Sat
        <Enumerador("NONE")> Nenhuma
        <Enumerador("WEP")> WEP
        <Enumerador("WPA-PERSONAL")> WPA_Personal
        <Enumerador("WPA-ENTERPRISE")> WPA_Enterprise
    End Enum

End Namespace
