Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Filiais.
''' </summary>
Public Class Filiais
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

    Private _Cidade As String
    Public Property Cidade As String
        Get
            Return _Cidade
        End Get
        Set(value As String)
            SetProperty(_Cidade, value)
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

    Private _Contabilista_Cidade As String
    Public Property Contabilista_Cidade As String
        Get
            Return _Contabilista_Cidade
        End Get
        Set(value As String)
            SetProperty(_Contabilista_Cidade, value)
        End Set
    End Property

    Private _Contabilista_UF As String
    Public Property Contabilista_UF As String
        Get
            Return _Contabilista_UF
        End Get
        Set(value As String)
            SetProperty(_Contabilista_UF, value)
        End Set
    End Property

    Private _Imagem_Fundo_Menu As String
    Public Property Imagem_Fundo_Menu As String
        Get
            Return _Imagem_Fundo_Menu
        End Get
        Set(value As String)
            SetProperty(_Imagem_Fundo_Menu, value)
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

    Private _Logotipo_Pequena As String
    Public Property Logotipo_Pequena As String
        Get
            Return _Logotipo_Pequena
        End Get
        Set(value As String)
            SetProperty(_Logotipo_Pequena, value)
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

    Private _Ordem_Cidade As Integer
    Public Property Ordem_Cidade As Integer
        Get
            Return _Ordem_Cidade
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Cidade, value)
        End Set
    End Property

    Private _Ordem_Cli_For As Integer
    Public Property Ordem_Cli_For As Integer
        Get
            Return _Ordem_Cli_For
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Cli_For, value)
        End Set
    End Property

    Private _UF As String
    Public Property UF As String
        Get
            Return _UF
        End Get
        Set(value As String)
            SetProperty(_UF, value)
        End Set
    End Property

    Private _Utilizo_Modulos_Fiscais As String
    Public Property Utilizo_Modulos_Fiscais As String
        Get
            Return _Utilizo_Modulos_Fiscais
        End Get
        Set(value As String)
            SetProperty(_Utilizo_Modulos_Fiscais, value)
        End Set
    End Property

    Private _Financeiro_Carencia As Integer
    Public Property Financeiro_Carencia As Integer
        Get
            Return _Financeiro_Carencia
        End Get
        Set(value As Integer)
            SetProperty(_Financeiro_Carencia, value)
        End Set
    End Property

    Private _Financeiro_Juros As Decimal
    Public Property Financeiro_Juros As Decimal
        Get
            Return _Financeiro_Juros
        End Get
        Set(value As Decimal)
            SetProperty(_Financeiro_Juros, value)
        End Set
    End Property

    Private _Financeiro_Multa As Decimal
    Public Property Financeiro_Multa As Decimal
        Get
            Return _Financeiro_Multa
        End Get
        Set(value As Decimal)
            SetProperty(_Financeiro_Multa, value)
        End Set
    End Property

    Private _Financeiro_Trabalha_Credito_Cliente As Boolean
    Public Property Financeiro_Trabalha_Credito_Cliente As Boolean
        Get
            Return _Financeiro_Trabalha_Credito_Cliente
        End Get
        Set(value As Boolean)
            SetProperty(_Financeiro_Trabalha_Credito_Cliente, value)
        End Set
    End Property

    ''' <summary>The branch's CNPJ (issuer of its fiscal documents).</summary>
    Private _CNPJ As String
    Public Property CNPJ As String
        Get
            Return _CNPJ
        End Get
        Set(value As String)
            SetProperty(_CNPJ, value)
        End Set
    End Property

    ''' <summary>The branch's state registration.</summary>
    Private _IE As String
    Public Property IE As String
        Get
            Return _IE
        End Get
        Set(value As String)
            SetProperty(_IE, value)
        End Set
    End Property

    ''' <summary>The issuing mode (tpEmis) of the branch's NF-e.</summary>
    Private _NFe_Tipo_Emissao As Integer
    Public Property NFe_Tipo_Emissao As Integer
        Get
            Return _NFe_Tipo_Emissao
        End Get
        Set(value As Integer)
            SetProperty(_NFe_Tipo_Emissao, value)
        End Set
    End Property

    ''' <summary>The issuing mode (tpEmis) of the branch's NFC-e.</summary>
    Private _NFCe_Tipo_Emissao As Integer
    Public Property NFCe_Tipo_Emissao As Integer
        Get
            Return _NFCe_Tipo_Emissao
        End Get
        Set(value As Integer)
            SetProperty(_NFCe_Tipo_Emissao, value)
        End Set
    End Property

    ''' <summary>The branch issues its notes in the production environment (otherwise in homologation).</summary>
    Private _NFe_Producao As Boolean
    Public Property NFe_Producao As Boolean
        Get
            Return _NFe_Producao
        End Get
        Set(value As Boolean)
            SetProperty(_NFe_Producao, value)
        End Set
    End Property

End Class
