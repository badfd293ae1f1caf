Namespace Enumerador.Financeiro

    Public Enum Obrigatoriedade
        Imprimir
        Perguntar
    End Enum

End Namespace
