Namespace Enumerador

    Public Enum Licencas
        Modulos
    End Enum

End Namespace
