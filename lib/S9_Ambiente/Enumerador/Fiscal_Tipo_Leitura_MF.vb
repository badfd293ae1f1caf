Namespace Enumerador

    Public Enum Fiscal_Tipo_Leitura_MF
        MF
        MFD
    End Enum

End Namespace
