''' <summary>What the boleto and carnê issuing screen prints: the boletos of accounts, or the carnê of a customer's receivables.</summary>
Public Enum Tipo_Tela_Emissao_Boleto_Carne
    Tela_Boletos_Contas
    Tela_Carne_Parcelas_Receber
End Enum
