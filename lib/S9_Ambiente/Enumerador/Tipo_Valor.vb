Namespace Enumerador

    Public Enum Tipo_Valor
        Percentual
        Igual
    End Enum

End Namespace
