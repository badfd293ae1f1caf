''' <summary>
''' A financial account as the screens read it, whatever the row type holding it.
''' </summary>
Public Interface IFinanceiro_Contas

    Property Cartao_Numero As String
    Property Cheque_Numero As String
    Property Codigo_Administradoras_Cartao As String
    Property Codigo_Cliente As String
    Property Codigo_Tipo_Conta As String
    Property Data_Emissao As Date?
    Property Data_Vencimento As Date?
    Property Descricao As String
    Property Ordem As Integer
    Property Ordem_Caixa As Integer
    Property Ordem_Cli_For As Integer
    Property Ordem_Financeiro_Relacao As Integer
    Property Ordem_Fornecedor_Custodia_Desconto As Integer
    Property Ordem_Lancamento_Bancario As Integer
    Property Ordem_Renegociado_Agrupado As Integer?
    Property Pagar_Receber As String
    Property Situacao As String
    Property Tag As String
    Property Tela_Origem As String
    Property Tipo As String
    Property Tipo_Conta As String
    Property Tipo_Recebido_Pago As String
    Property Valor_Base As Decimal
    Property Valor_Taxa As Decimal
    Property Valor_Total As Decimal
    Property Valor_Total_Cobrado As Decimal
    Property Valor_Juros As Decimal
    Property Ordem_Conta_Bancaria As Integer

End Interface
