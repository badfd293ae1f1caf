Namespace Enumerador

    Public Enum Tipo_Transporte
        Proprio
        Transportadora
    End Enum

End Namespace
