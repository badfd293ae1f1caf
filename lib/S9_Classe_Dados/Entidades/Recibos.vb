Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Recibos: a receipt issued, its number (Ordem), who paid or was paid (Nome_Cli_For, CNPJ_CPF,
''' Endereco, Nome_Responsavel), the value, place and date, and its text: every line in Descricao (one per line),
''' the page shown in Linha_Obs_1 to Linha_Obs_8.
''' </summary>
Public Class Recibos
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

    Private _Ordem_Cli_For As Integer
    Public Property Ordem_Cli_For As Integer
        Get
            Return _Ordem_Cli_For
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Cli_For, value)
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

    Private _Ordem_Funcionario As Integer
    Public Property Ordem_Funcionario As Integer
        Get
            Return _Ordem_Funcionario
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Funcionario, value)
        End Set
    End Property

    Private _Tela_Origem As String
    Public Property Tela_Origem As String
        Get
            Return _Tela_Origem
        End Get
        Set(value As String)
            SetProperty(_Tela_Origem, value)
        End Set
    End Property

    Private _Data_Recibo As Date?
    Public Property Data_Recibo As Date?
        Get
            Return _Data_Recibo
        End Get
        Set(value As Date?)
            SetProperty(_Data_Recibo, value)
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

    Private _Nome_Cli_For As String
    Public Property Nome_Cli_For As String
        Get
            Return _Nome_Cli_For
        End Get
        Set(value As String)
            SetProperty(_Nome_Cli_For, value)
        End Set
    End Property

    Private _CNPJ_CPF As String
    Public Property CNPJ_CPF As String
        Get
            Return _CNPJ_CPF
        End Get
        Set(value As String)
            SetProperty(_CNPJ_CPF, value)
        End Set
    End Property

    Private _Endereco As String
    Public Property Endereco As String
        Get
            Return _Endereco
        End Get
        Set(value As String)
            SetProperty(_Endereco, value)
        End Set
    End Property

    Private _Nome_Responsavel As String
    Public Property Nome_Responsavel As String
        Get
            Return _Nome_Responsavel
        End Get
        Set(value As String)
            SetProperty(_Nome_Responsavel, value)
        End Set
    End Property

    Private _Nome_Empresa_Fornecedor As String
    Public Property Nome_Empresa_Fornecedor As String
        Get
            Return _Nome_Empresa_Fornecedor
        End Get
        Set(value As String)
            SetProperty(_Nome_Empresa_Fornecedor, value)
        End Set
    End Property

    Private _Valor As Decimal
    Public Property Valor As Decimal
        Get
            Return _Valor
        End Get
        Set(value As Decimal)
            SetProperty(_Valor, value)
        End Set
    End Property

    Private _Descricao As String
    Public Property Descricao As String
        Get
            Return _Descricao
        End Get
        Set(value As String)
            SetProperty(_Descricao, value)
        End Set
    End Property

    Private _Linha_Obs_1 As String
    Public Property Linha_Obs_1 As String
        Get
            Return _Linha_Obs_1
        End Get
        Set(value As String)
            SetProperty(_Linha_Obs_1, value)
        End Set
    End Property

    Private _Linha_Obs_2 As String
    Public Property Linha_Obs_2 As String
        Get
            Return _Linha_Obs_2
        End Get
        Set(value As String)
            SetProperty(_Linha_Obs_2, value)
        End Set
    End Property

    Private _Linha_Obs_3 As String
    Public Property Linha_Obs_3 As String
        Get
            Return _Linha_Obs_3
        End Get
        Set(value As String)
            SetProperty(_Linha_Obs_3, value)
        End Set
    End Property

    Private _Linha_Obs_4 As String
    Public Property Linha_Obs_4 As String
        Get
            Return _Linha_Obs_4
        End Get
        Set(value As String)
            SetProperty(_Linha_Obs_4, value)
        End Set
    End Property

    Private _Linha_Obs_5 As String
    Public Property Linha_Obs_5 As String
        Get
            Return _Linha_Obs_5
        End Get
        Set(value As String)
            SetProperty(_Linha_Obs_5, value)
        End Set
    End Property

    Private _Linha_Obs_6 As String
    Public Property Linha_Obs_6 As String
        Get
            Return _Linha_Obs_6
        End Get
        Set(value As String)
            SetProperty(_Linha_Obs_6, value)
        End Set
    End Property

    Private _Linha_Obs_7 As String
    Public Property Linha_Obs_7 As String
        Get
            Return _Linha_Obs_7
        End Get
        Set(value As String)
            SetProperty(_Linha_Obs_7, value)
        End Set
    End Property

    Private _Linha_Obs_8 As String
    Public Property Linha_Obs_8 As String
        Get
            Return _Linha_Obs_8
        End Get
        Set(value As String)
            SetProperty(_Linha_Obs_8, value)
        End Set
    End Property

End Class
