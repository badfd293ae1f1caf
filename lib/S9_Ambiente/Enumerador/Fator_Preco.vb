Namespace Enumerador

    Public Enum Fator_Preco
        Aumento
        Diminuicao
    End Enum

End Namespace
