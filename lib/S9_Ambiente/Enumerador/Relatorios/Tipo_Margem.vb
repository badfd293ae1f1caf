Namespace Enumerador.Relatorios

    Public Enum Tipo_Margem
        AUTOMATICO
    End Enum

End Namespace
