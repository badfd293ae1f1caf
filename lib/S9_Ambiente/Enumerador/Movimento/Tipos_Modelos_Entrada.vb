Namespace Enumerador.Movimento

    Public Enum Tipos_Modelos_Entrada
        Nota_Fiscal_Eletronica
        Saida_NFe
        Saida_NFCe
        Nota_Fiscal_Eletronica_Servicos
        Nota_Fiscal
        Nota_Fiscal_0s
        SelfServico
        SAT
        NFCe
        NFe
    End Enum

End Namespace
