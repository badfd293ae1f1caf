Namespace Enumerador

    Public Enum Cli_For_Tipo_Filtro
        Email
        Somente_Clientes
    End Enum

End Namespace
