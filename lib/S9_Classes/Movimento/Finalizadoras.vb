''' <summary>
''' What a quotation (orçamento) does to the balances when it becomes a sale (Operacoes.Orcamento_Muda_Saldo):
''' Nenhuma, it turns into a finished sale; Ag_Aguardando, it turns into a sale left waiting (em aguardando).
''' </summary>
Public Enum Finalizadoras
    Nenhuma = 0
    Ag_Aguardando = 1
End Enum
