''' <summary>What a customer/supplier credit entry does with the value: the company gives it back (takes it from the
''' credit) or the customer pays it to the company (adds it to the credit).</summary>
Public Enum Credito_Fornecedor_Acao_Valor_Movimentado
    Retirada_Empresa_Para_Cliente = 0
    Pagamento_Cliente_Para_Empresa = 1
End Enum
