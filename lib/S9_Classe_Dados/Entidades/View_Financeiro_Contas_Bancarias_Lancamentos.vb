Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table View_Financeiro_Contas_Bancarias_Lancamentos: a bank entry as the searches list it. As an
''' account (IFinanceiro_Contas) an entry not yet identified is what a receipt takes in: its value is the value of
''' the entry and Ordem_Lancamento_Bancario is the entry's Ordem.
''' </summary>
Public Class View_Financeiro_Contas_Bancarias_Lancamentos
    Inherits BindableBase
    Implements IFinanceiro_Contas

    Private _Ordem As Integer
    Public Property Ordem As Integer Implements IFinanceiro_Contas.Ordem
        Get
            Return _Ordem
        End Get
        Set(value As Integer)
            SetProperty(_Ordem, value)
        End Set
    End Property

    Private _Tela_Origem As String
    Public Property Tela_Origem As String Implements IFinanceiro_Contas.Tela_Origem
        Get
            Return _Tela_Origem
        End Get
        Set(value As String)
            SetProperty(_Tela_Origem, value)
        End Set
    End Property

    Public Property Ordem_Conta_Bancaria As Integer Implements IFinanceiro_Contas.Ordem_Conta_Bancaria
    Public Property Codigo_Conta_Bancaria As String
    Public Property Nome_Conta_Bancaria As String
    Public Property Ordem_Filial As Integer
    Public Property Ordem_Cli_For As Integer Implements IFinanceiro_Contas.Ordem_Cli_For
    Public Property Data_Emissao As Date? Implements IFinanceiro_Contas.Data_Emissao
    Public Property Data_Gravacao As Date?
    Public Property Numero_Documento As String
    Public Property Tipo_Documento As String
    Public Property Descricao As String Implements IFinanceiro_Contas.Descricao
    Public Property Valor As Decimal
    Public Property Credito_Debito As String
    Public Property Consolidado As Boolean

    Public Property Cartao_Numero As String Implements IFinanceiro_Contas.Cartao_Numero
    Public Property Cheque_Numero As String Implements IFinanceiro_Contas.Cheque_Numero
    Public Property Codigo_Administradoras_Cartao As String Implements IFinanceiro_Contas.Codigo_Administradoras_Cartao
    Public Property Codigo_Cliente As String Implements IFinanceiro_Contas.Codigo_Cliente
    Public Property Codigo_Tipo_Conta As String Implements IFinanceiro_Contas.Codigo_Tipo_Conta
    Public Property Data_Vencimento As Date? Implements IFinanceiro_Contas.Data_Vencimento
    Public Property Ordem_Caixa As Integer Implements IFinanceiro_Contas.Ordem_Caixa
    Public Property Ordem_Financeiro_Relacao As Integer Implements IFinanceiro_Contas.Ordem_Financeiro_Relacao
    Public Property Ordem_Fornecedor_Custodia_Desconto As Integer Implements IFinanceiro_Contas.Ordem_Fornecedor_Custodia_Desconto
    Public Property Ordem_Renegociado_Agrupado As Integer? Implements IFinanceiro_Contas.Ordem_Renegociado_Agrupado
    Public Property Pagar_Receber As String Implements IFinanceiro_Contas.Pagar_Receber
    Public Property Situacao As String Implements IFinanceiro_Contas.Situacao
    Public Property Tag As String Implements IFinanceiro_Contas.Tag
    Public Property Tipo As String Implements IFinanceiro_Contas.Tipo
    Public Property Tipo_Conta As String Implements IFinanceiro_Contas.Tipo_Conta
    Public Property Tipo_Recebido_Pago As String Implements IFinanceiro_Contas.Tipo_Recebido_Pago
    Public Property Valor_Taxa As Decimal Implements IFinanceiro_Contas.Valor_Taxa
    Public Property Valor_Juros As Decimal Implements IFinanceiro_Contas.Valor_Juros

    Public Property Ordem_Lancamento_Bancario As Integer Implements IFinanceiro_Contas.Ordem_Lancamento_Bancario
        Get
            Return Ordem
        End Get
        Set(value As Integer)
            Ordem = value
        End Set
    End Property

    Public Property Valor_Base As Decimal Implements IFinanceiro_Contas.Valor_Base
        Get
            Return Valor
        End Get
        Set(value As Decimal)
            Valor = value
        End Set
    End Property

    Public Property Valor_Total As Decimal Implements IFinanceiro_Contas.Valor_Total
        Get
            Return Valor
        End Get
        Set(value As Decimal)
            Valor = value
        End Set
    End Property

    Public Property Valor_Total_Cobrado As Decimal Implements IFinanceiro_Contas.Valor_Total_Cobrado
        Get
            Return Valor
        End Get
        Set(value As Decimal)
            Valor = value
        End Set
    End Property

End Class
