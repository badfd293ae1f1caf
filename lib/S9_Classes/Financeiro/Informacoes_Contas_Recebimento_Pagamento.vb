Imports JaltaRio_Classe_Dados

''' <summary>
''' An account being settled on the receipt/payment screen: its value, the taxes withheld from it (not received),
''' its due date, its customer/supplier and, when it is a stored account, its Ordem.
''' </summary>
Public Class Informacoes_Contas_Recebimento_Pagamento
    Inherits BindableBase

    Public Property Ordem_Conta As Integer
    Public Property Ordem_Cli_For As Integer
    Public Property Valor_Conta As Decimal
    Public Property Valor_Retencao As Decimal
    Public Property Data_Vencimento As Date?

End Class
