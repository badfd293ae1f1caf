Namespace Enumerador.Movimento

    Public Enum Tipos_Modelos_Entrada
        <Enumerador("55")> Nota_Fiscal_Eletronica
        <Enumerador("55")> Saida_NFe
        <Enumerador("65")> Saida_NFCe
        <Enumerador("65")> Nota_Fiscal_Eletronica_Servicos
        Nota_Fiscal
        Nota_Fiscal_0s
        SelfServico
        <Enumerador("59")> SAT
        <Enumerador("65")> NFCe
        <Enumerador("55")> NFe
    End Enum

End Namespace
