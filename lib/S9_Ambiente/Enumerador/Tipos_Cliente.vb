Namespace Enumerador

    Public Enum Tipos_Cliente
        Fornecedor
        Cliente
        COMISSIONADO
    End Enum

End Namespace
