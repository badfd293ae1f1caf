Namespace Enumerador

    Public Enum Tela
        Minha_Lista
        Libera_Senha
    End Enum

End Namespace
