Namespace Enumerador.SAT

    Public Enum Tipo_Seguranca_Rede_Sem_Fio_Sat
        Nenhuma
        WEP
        WPA_Personal
        WPA_Enterprise
    End Enum

End Namespace
