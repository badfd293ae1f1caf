Namespace Enumerador.Relatorios

    Public Enum Tipo_Relatorios_A_Fazer
        Geral
    End Enum

End Namespace
