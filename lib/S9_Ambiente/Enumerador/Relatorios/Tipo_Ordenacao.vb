Namespace Enumerador.Relatorios

    Public Enum Tipo_Ordenacao
        Decrescente
        Crescente
    End Enum

End Namespace
