Namespace Enumerador

    Public Enum Fiscal_Tipo_Imprime_MF
        SINTETICO
    End Enum

End Namespace
