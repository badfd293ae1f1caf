Namespace Enumerador.Movimento

    Public Enum Desconto_Precos_Promocionais
        Nao_Permitir_Desconto
        Lancar_Desconto_Na_Diferenca
    End Enum

End Namespace
