Namespace Enumerador

    Public Enum Tipo_Operacao
        Entrada
        Saida
    End Enum

End Namespace
