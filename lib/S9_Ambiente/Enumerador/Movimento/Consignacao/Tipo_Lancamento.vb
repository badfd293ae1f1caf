Namespace Enumerador.Movimento.Consignacao

    Public Enum Tipo_Lancamento
        Leitor_Code_Pro
    End Enum

End Namespace
