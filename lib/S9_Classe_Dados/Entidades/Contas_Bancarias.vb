Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Contas_Bancarias.
''' </summary>
Public Class Contas_Bancarias
    Inherits BindableBase

    Private _Ordem As Integer
    Public Property Ordem As Integer
        Get
            Return _Ordem
        End Get
        Set(value As Integer)
            SetProperty(_Ordem, value)
        End Set
    End Property

    Private _Codigo As String
    Public Property Codigo As String
        Get
            Return _Codigo
        End Get
        Set(value As String)
            SetProperty(_Codigo, value)
        End Set
    End Property

    Private _Nome As String
    Public Property Nome As String
        Get
            Return _Nome
        End Get
        Set(value As String)
            SetProperty(_Nome, value)
        End Set
    End Property

    Private _Ordem_Filial As Integer
    Public Property Ordem_Filial As Integer
        Get
            Return _Ordem_Filial
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Filial, value)
        End Set
    End Property

    ''' <summary>The bank of the account (Bancos); its code chooses the slip layout.</summary>
    Private _Ordem_Banco As Integer
    Public Property Ordem_Banco As Integer
        Get
            Return _Ordem_Banco
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Banco, value)
        End Set
    End Property

    Private _Agencia As String
    Public Property Agencia As String
        Get
            Return _Agencia
        End Get
        Set(value As String)
            SetProperty(_Agencia, value)
        End Set
    End Property

    Private _Numero_Conta As String
    Public Property Numero_Conta As String
        Get
            Return _Numero_Conta
        End Get
        Set(value As String)
            SetProperty(_Numero_Conta, value)
        End Set
    End Property

    ''' <summary>Slips of receivables are issued on this account.</summary>
    Private _Cliente_Gera_Boleto As Boolean
    Public Property Cliente_Gera_Boleto As Boolean
        Get
            Return _Cliente_Gera_Boleto
        End Get
        Set(value As Boolean)
            SetProperty(_Cliente_Gera_Boleto, value)
        End Set
    End Property

    ''' <summary>The slip wallet at the bank.</summary>
    Private _Carteira As String
    Public Property Carteira As String
        Get
            Return _Carteira
        End Get
        Set(value As String)
            SetProperty(_Carteira, value)
        End Set
    End Property

    ''' <summary>The company's code at the bank, printed and put in the barcode.</summary>
    Private _Codigo_Beneficiario As String
    Public Property Codigo_Beneficiario As String
        Get
            Return _Codigo_Beneficiario
        End Get
        Set(value As String)
            SetProperty(_Codigo_Beneficiario, value)
        End Set
    End Property

    ''' <summary>The last our number given to a slip of this account.</summary>
    Private _Nosso_Numero As String
    Public Property Nosso_Numero As String
        Get
            Return _Nosso_Numero
        End Get
        Set(value As String)
            SetProperty(_Nosso_Numero, value)
        End Set
    End Property

    Private _Especie_Documento As String
    Public Property Especie_Documento As String
        Get
            Return _Especie_Documento
        End Get
        Set(value As String)
            SetProperty(_Especie_Documento, value)
        End Set
    End Property

    Private _Local_Pagamento As String
    Public Property Local_Pagamento As String
        Get
            Return _Local_Pagamento
        End Get
        Set(value As String)
            SetProperty(_Local_Pagamento, value)
        End Set
    End Property

    ''' <summary>Text for the payer printed on every slip.</summary>
    Private _Texto_Demonstrativo As String
    Public Property Texto_Demonstrativo As String
        Get
            Return _Texto_Demonstrativo
        End Get
        Set(value As String)
            SetProperty(_Texto_Demonstrativo, value)
        End Set
    End Property

    ''' <summary>Instructions to the bank's cashier printed on every slip.</summary>
    Private _Texto_Instrucao As String
    Public Property Texto_Instrucao As String
        Get
            Return _Texto_Instrucao
        End Get
        Set(value As String)
            SetProperty(_Texto_Instrucao, value)
        End Set
    End Property

    ''' <summary>Check digit of the branch (agência).</summary>
    Private _Digito_Agencia As String
    Public Property Digito_Agencia As String
        Get
            Return _Digito_Agencia
        End Get
        Set(value As String)
            SetProperty(_Digito_Agencia, value)
        End Set
    End Property

    ''' <summary>Check digit of the account number.</summary>
    Private _Digito_Conta As String
    Public Property Digito_Conta As String
        Get
            Return _Digito_Conta
        End Get
        Set(value As String)
            SetProperty(_Digito_Conta, value)
        End Set
    End Property

    ''' <summary>Check digit of branch and account together (banks that use one).</summary>
    Private _Digito_Agencia_Conta As String
    Public Property Digito_Agencia_Conta As String
        Get
            Return _Digito_Agencia_Conta
        End Get
        Set(value As String)
            SetProperty(_Digito_Agencia_Conta, value)
        End Set
    End Property

    ''' <summary>The account manager at the bank.</summary>
    Private _Gerente As String
    Public Property Gerente As String
        Get
            Return _Gerente
        End Get
        Set(value As String)
            SetProperty(_Gerente, value)
        End Set
    End Property

    Private _Telefones As String
    Public Property Telefones As String
        Get
            Return _Telefones
        End Get
        Set(value As String)
            SetProperty(_Telefones, value)
        End Set
    End Property

    ''' <summary>The overdraft limit of the account.</summary>
    Private _Limite_Credito As Decimal
    Public Property Limite_Credito As Decimal
        Get
            Return _Limite_Credito
        End Get
        Set(value As Decimal)
            SetProperty(_Limite_Credito, value)
        End Set
    End Property

    ''' <summary>The supplier (Cli_For) the bank's charges are payable to.</summary>
    Private _Ordem_Fornecedor As Integer
    Public Property Ordem_Fornecedor As Integer
        Get
            Return _Ordem_Fornecedor
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Fornecedor, value)
        End Set
    End Property

    Private _Inativo As Boolean
    Public Property Inativo As Boolean
        Get
            Return _Inativo
        End Get
        Set(value As Boolean)
            SetProperty(_Inativo, value)
        End Set
    End Property

    ''' <summary>Only the employees listed (Contas_Bancarias_Funcionarios) may move the account.</summary>
    Private _Restringir_Funcionarios As Boolean
    Public Property Restringir_Funcionarios As Boolean
        Get
            Return _Restringir_Funcionarios
        End Get
        Set(value As Boolean)
            SetProperty(_Restringir_Funcionarios, value)
        End Set
    End Property

    ''' <summary>The slip layout (bank) the account's slips are printed with.</summary>
    Private _Layout_Boleto As String
    Public Property Layout_Boleto As String
        Get
            Return _Layout_Boleto
        End Get
        Set(value As String)
            SetProperty(_Layout_Boleto, value)
        End Set
    End Property

    ''' <summary>The branch whose data the slips print as the beneficiary.</summary>
    Private _Ordem_Filial_Boleto As Integer
    Public Property Ordem_Filial_Boleto As Integer
        Get
            Return _Ordem_Filial_Boleto
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Filial_Boleto, value)
        End Set
    End Property

    ''' <summary>The plan of accounts (level 3) of the fees of slips settled through a CNAB return file.</summary>
    Private _Ordem_Plano_Contas3_Cnab As Integer
    Public Property Ordem_Plano_Contas3_Cnab As Integer
        Get
            Return _Ordem_Plano_Contas3_Cnab
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Plano_Contas3_Cnab, value)
        End Set
    End Property

    ''' <summary>CNAB returns: no fee is charged for a rejected slip.</summary>
    Private _Cnab_Nao_Gera_Taxa As Boolean
    Public Property Cnab_Nao_Gera_Taxa As Boolean
        Get
            Return _Cnab_Nao_Gera_Taxa
        End Get
        Set(value As Boolean)
            SetProperty(_Cnab_Nao_Gera_Taxa, value)
        End Set
    End Property

    ''' <summary>CNAB returns: a fixed fee (Cnab_Taxa_Valor) is charged for a rejected slip.</summary>
    Private _Cnab_E_Cobrado As Boolean
    Public Property Cnab_E_Cobrado As Boolean
        Get
            Return _Cnab_E_Cobrado
        End Get
        Set(value As Boolean)
            SetProperty(_Cnab_E_Cobrado, value)
        End Set
    End Property

    Private _Cnab_Taxa_Valor As Decimal
    Public Property Cnab_Taxa_Valor As Decimal
        Get
            Return _Cnab_Taxa_Valor
        End Get
        Set(value As Decimal)
            SetProperty(_Cnab_Taxa_Valor, value)
        End Set
    End Property

    ''' <summary>CNAB returns: the fee of a rejected slip as a percentage of its value.</summary>
    Private _Cnab_Taxa_Percentual As Decimal
    Public Property Cnab_Taxa_Percentual As Decimal
        Get
            Return _Cnab_Taxa_Percentual
        End Get
        Set(value As Decimal)
            SetProperty(_Cnab_Taxa_Percentual, value)
        End Set
    End Property

    ''' <summary>The CNAB layout (240 or 400 positions) the account's slips are registered at the bank in; 0: no remittance.</summary>
    Private _Layout_Cnab As Integer
    Public Property Layout_Cnab As Integer
        Get
            Return _Layout_Cnab
        End Get
        Set(value As Integer)
            SetProperty(_Layout_Cnab, value)
        End Set
    End Property

End Class
