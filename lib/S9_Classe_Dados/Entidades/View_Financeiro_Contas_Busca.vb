Imports JaltaRio_Classe_Dados
Imports S9_Ambiente.Enumerador.Financeiro

''' <summary>
''' Row of the table View_Financeiro_Contas_Busca.
''' </summary>
Public Class View_Financeiro_Contas_Busca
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

    Private _Cartao_Numero As String
    Public Property Cartao_Numero As String Implements IFinanceiro_Contas.Cartao_Numero
        Get
            Return _Cartao_Numero
        End Get
        Set(value As String)
            SetProperty(_Cartao_Numero, value)
        End Set
    End Property

    Private _Cheque_Numero As String
    Public Property Cheque_Numero As String Implements IFinanceiro_Contas.Cheque_Numero
        Get
            Return _Cheque_Numero
        End Get
        Set(value As String)
            SetProperty(_Cheque_Numero, value)
        End Set
    End Property

    Private _Cidade_Cli_For_Cob As String
    Public Property Cidade_Cli_For_Cob As String
        Get
            Return _Cidade_Cli_For_Cob
        End Get
        Set(value As String)
            SetProperty(_Cidade_Cli_For_Cob, value)
        End Set
    End Property

    Private _Codigo_Administradoras_Cartao As String
    Public Property Codigo_Administradoras_Cartao As String Implements IFinanceiro_Contas.Codigo_Administradoras_Cartao
        Get
            Return _Codigo_Administradoras_Cartao
        End Get
        Set(value As String)
            SetProperty(_Codigo_Administradoras_Cartao, value)
        End Set
    End Property

    Private _Codigo_Cliente As String
    Public Property Codigo_Cliente As String Implements IFinanceiro_Contas.Codigo_Cliente
        Get
            Return _Codigo_Cliente
        End Get
        Set(value As String)
            SetProperty(_Codigo_Cliente, value)
        End Set
    End Property

    Private _Codigo_Tipo_Conta As String
    Public Property Codigo_Tipo_Conta As String Implements IFinanceiro_Contas.Codigo_Tipo_Conta
        Get
            Return _Codigo_Tipo_Conta
        End Get
        Set(value As String)
            SetProperty(_Codigo_Tipo_Conta, value)
        End Set
    End Property

    Private _Data_Emissao As Date?
    Public Property Data_Emissao As Date? Implements IFinanceiro_Contas.Data_Emissao
        Get
            Return _Data_Emissao
        End Get
        Set(value As Date?)
            SetProperty(_Data_Emissao, value)
        End Set
    End Property

    Private _Data_Vencimento As Date?
    Public Property Data_Vencimento As Date? Implements IFinanceiro_Contas.Data_Vencimento
        Get
            Return _Data_Vencimento
        End Get
        Set(value As Date?)
            SetProperty(_Data_Vencimento, value)
        End Set
    End Property

    Private _Descricao As String
    Public Property Descricao As String Implements IFinanceiro_Contas.Descricao
        Get
            Return _Descricao
        End Get
        Set(value As String)
            SetProperty(_Descricao, value)
        End Set
    End Property

    Private _Ordem_Caixa As Integer
    Public Property Ordem_Caixa As Integer Implements IFinanceiro_Contas.Ordem_Caixa
        Get
            Return _Ordem_Caixa
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Caixa, value)
        End Set
    End Property

    Private _Ordem_Cli_For As Integer
    Public Property Ordem_Cli_For As Integer Implements IFinanceiro_Contas.Ordem_Cli_For
        Get
            Return _Ordem_Cli_For
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Cli_For, value)
        End Set
    End Property

    Private _Ordem_Financeiro_Relacao As Integer
    Public Property Ordem_Financeiro_Relacao As Integer Implements IFinanceiro_Contas.Ordem_Financeiro_Relacao
        Get
            Return _Ordem_Financeiro_Relacao
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Financeiro_Relacao, value)
        End Set
    End Property

    Private _Ordem_Fornecedor_Custodia_Desconto As Integer
    Public Property Ordem_Fornecedor_Custodia_Desconto As Integer Implements IFinanceiro_Contas.Ordem_Fornecedor_Custodia_Desconto
        Get
            Return _Ordem_Fornecedor_Custodia_Desconto
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Fornecedor_Custodia_Desconto, value)
        End Set
    End Property

    Private _Ordem_Lancamento_Bancario As Integer
    Public Property Ordem_Lancamento_Bancario As Integer Implements IFinanceiro_Contas.Ordem_Lancamento_Bancario
        Get
            Return _Ordem_Lancamento_Bancario
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Lancamento_Bancario, value)
        End Set
    End Property

    Private _Ordem_Renegociado_Agrupado As Integer?
    Public Property Ordem_Renegociado_Agrupado As Integer? Implements IFinanceiro_Contas.Ordem_Renegociado_Agrupado
        Get
            Return _Ordem_Renegociado_Agrupado
        End Get
        Set(value As Integer?)
            SetProperty(_Ordem_Renegociado_Agrupado, value)
        End Set
    End Property

    Private _Pagar_Receber As String
    Public Property Pagar_Receber As String Implements IFinanceiro_Contas.Pagar_Receber
        Get
            Return _Pagar_Receber
        End Get
        Set(value As String)
            SetProperty(_Pagar_Receber, value)
        End Set
    End Property

    Private _Situacao As String
    Public Property Situacao As String Implements IFinanceiro_Contas.Situacao
        Get
            Return _Situacao
        End Get
        Set(value As String)
            SetProperty(_Situacao, value)
        End Set
    End Property

    Private _Tag As String
    Public Property Tag As String Implements IFinanceiro_Contas.Tag
        Get
            Return _Tag
        End Get
        Set(value As String)
            SetProperty(_Tag, value)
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

    Private _Tipo As String
    Public Property Tipo As String Implements IFinanceiro_Contas.Tipo
        Get
            Return _Tipo
        End Get
        Set(value As String)
            SetProperty(_Tipo, value)
        End Set
    End Property

    Private _Tipo_Conta As String
    Public Property Tipo_Conta As String Implements IFinanceiro_Contas.Tipo_Conta
        Get
            Return _Tipo_Conta
        End Get
        Set(value As String)
            SetProperty(_Tipo_Conta, value)
        End Set
    End Property

    Private _Tipo_Recebido_Pago As String
    Public Property Tipo_Recebido_Pago As String Implements IFinanceiro_Contas.Tipo_Recebido_Pago
        Get
            Return _Tipo_Recebido_Pago
        End Get
        Set(value As String)
            SetProperty(_Tipo_Recebido_Pago, value)
        End Set
    End Property

    Private _Valor_Base As Decimal
    Public Property Valor_Base As Decimal Implements IFinanceiro_Contas.Valor_Base
        Get
            Return _Valor_Base
        End Get
        Set(value As Decimal)
            SetProperty(_Valor_Base, value)
        End Set
    End Property

    Private _Valor_Taxa As Decimal
    Public Property Valor_Taxa As Decimal Implements IFinanceiro_Contas.Valor_Taxa
        Get
            Return _Valor_Taxa
        End Get
        Set(value As Decimal)
            SetProperty(_Valor_Taxa, value)
        End Set
    End Property

    Private _Valor_Total As Decimal
    Public Property Valor_Total As Decimal Implements IFinanceiro_Contas.Valor_Total
        Get
            Return _Valor_Total
        End Get
        Set(value As Decimal)
            SetProperty(_Valor_Total, value)
        End Set
    End Property

    Private _Valor_Total_Cobrado As Decimal
    Public Property Valor_Total_Cobrado As Decimal Implements IFinanceiro_Contas.Valor_Total_Cobrado
        Get
            Return _Valor_Total_Cobrado
        End Get
        Set(value As Decimal)
            SetProperty(_Valor_Total_Cobrado, value)
        End Set
    End Property

    Private _Valor_Juros As Decimal
    Public Property Valor_Juros As Decimal Implements IFinanceiro_Contas.Valor_Juros
        Get
            Return _Valor_Juros
        End Get
        Set(value As Decimal)
            SetProperty(_Valor_Juros, value)
        End Set
    End Property

    Private _Ordem_Conta_Bancaria As Integer
    Public Property Ordem_Conta_Bancaria As Integer Implements IFinanceiro_Contas.Ordem_Conta_Bancaria
        Get
            Return _Ordem_Conta_Bancaria
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Conta_Bancaria, value)
        End Set
    End Property

    ''' <summary>The row is among those chosen on the screen (not stored).</summary>
    Private _Selecionado As Boolean
    <System.ComponentModel.DataAnnotations.Schema.NotMapped>
    Public Property Selecionado As Boolean
        Get
            Return _Selecionado
        End Get
        Set(value As Boolean)
            SetProperty(_Selecionado, value)
        End Set
    End Property

    ''' <summary>
    ''' The group of the account's kind (Tipo) the accounts entry shows its columns by (a Tipos_De_Conta_Grupo code):
    ''' cheques, card accounts (of an administrator), the titles a bank may discount or hold in custody (slip, invoice and
    ''' booklet: the discount group, with the booklet, our-number, fee and custody columns), else the default group.
    ''' </summary>
    Public ReadOnly Property Tipo_Conta_Grupo As Integer
        Get
            Select Case CInt(Val(Tipo))
                Case Tipos_Conta.Cheque, Tipos_Conta.Cheque_Pre, Tipos_Conta.Cheque_A_Vista, Tipos_Conta.Cheque_Prazo
                    Return Tipos_De_Conta_Grupo.Cheque_Proprio_Terceiro
                Case Tipos_Conta.Cart_o_de_Cr_dito, Tipos_Conta.Cart_o_de_D_bito, Tipos_Conta.Cart_o_de_Conv_nio, Tipos_Conta.Cartoes
                    Return Tipos_De_Conta_Grupo.Conta_Administradora
                Case Tipos_Conta.Boleto, Tipos_Conta.Duplicata, Tipos_Conta.Carne, Tipos_Conta.Carnê
                    Return Tipos_De_Conta_Grupo.Desconto_Em_Cheque
            End Select
            Return Tipos_De_Conta_Grupo.Padrao
        End Get
    End Property

End Class
