Namespace Enumerador

    Public Enum Fisica_Juridica_Cliente
        Fisica
        JURIDICA
        Física
        Júridica
        Estrangeiro
    End Enum

End Namespace
