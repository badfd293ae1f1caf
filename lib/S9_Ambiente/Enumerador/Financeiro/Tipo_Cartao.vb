Namespace Enumerador.Financeiro

    Public Enum Tipo_Cartao
        Débito
    End Enum

End Namespace
