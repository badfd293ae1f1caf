Namespace Enumerador.Movimento

    Public Enum Desconto_Precos_Promocionais
        Lancar_Desconto_Na_Diferenca
    End Enum

End Namespace
