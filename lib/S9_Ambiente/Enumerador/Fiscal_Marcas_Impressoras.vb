Namespace Enumerador

    Public Enum Fiscal_Marcas_Impressoras
        Bematech
        Daruma
        Elgin
        Epson
        Sweda
    End Enum

End Namespace
