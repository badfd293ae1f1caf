Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Frete_Transportadora: the company data of a carrier (the Frete of Ordem_Frete, of
''' transport type "T"): documents, phones, address, the customer/supplier register made for it
''' (Ordem_Cli_For) and the state last edited on its price tab.
''' </summary>
Public Class Frete_Transportadora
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

    Private _Ordem_Frete As Integer
    Public Property Ordem_Frete As Integer
        Get
            Return _Ordem_Frete
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Frete, value)
        End Set
    End Property

    Private _Fisica_Juridica As String
    Public Property Fisica_Juridica As String
        Get
            Return _Fisica_Juridica
        End Get
        Set(value As String)
            SetProperty(_Fisica_Juridica, value)
        End Set
    End Property

    Private _CPF As String
    Public Property CPF As String
        Get
            Return _CPF
        End Get
        Set(value As String)
            SetProperty(_CPF, value)
        End Set
    End Property

    Private _CNPJ As String
    Public Property CNPJ As String
        Get
            Return _CNPJ
        End Get
        Set(value As String)
            SetProperty(_CNPJ, value)
        End Set
    End Property

    Private _Ins_Estadual As String
    Public Property Ins_Estadual As String
        Get
            Return _Ins_Estadual
        End Get
        Set(value As String)
            SetProperty(_Ins_Estadual, value)
        End Set
    End Property

    Private _Telefone As String
    Public Property Telefone As String
        Get
            Return _Telefone
        End Get
        Set(value As String)
            SetProperty(_Telefone, value)
        End Set
    End Property

    Private _Fax As String
    Public Property Fax As String
        Get
            Return _Fax
        End Get
        Set(value As String)
            SetProperty(_Fax, value)
        End Set
    End Property

    Private _Contato As String
    Public Property Contato As String
        Get
            Return _Contato
        End Get
        Set(value As String)
            SetProperty(_Contato, value)
        End Set
    End Property

    Private _Email As String
    Public Property Email As String
        Get
            Return _Email
        End Get
        Set(value As String)
            SetProperty(_Email, value)
        End Set
    End Property

    Private _Website As String
    Public Property Website As String
        Get
            Return _Website
        End Get
        Set(value As String)
            SetProperty(_Website, value)
        End Set
    End Property

    Private _Email_NFe As String
    Public Property Email_NFe As String
        Get
            Return _Email_NFe
        End Get
        Set(value As String)
            SetProperty(_Email_NFe, value)
        End Set
    End Property

    Private _Observacao As String
    Public Property Observacao As String
        Get
            Return _Observacao
        End Get
        Set(value As String)
            SetProperty(_Observacao, value)
        End Set
    End Property

    Private _CEP As String
    Public Property CEP As String
        Get
            Return _CEP
        End Get
        Set(value As String)
            SetProperty(_CEP, value)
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

    Private _Numero As String
    Public Property Numero As String
        Get
            Return _Numero
        End Get
        Set(value As String)
            SetProperty(_Numero, value)
        End Set
    End Property

    Private _Complemento As String
    Public Property Complemento As String
        Get
            Return _Complemento
        End Get
        Set(value As String)
            SetProperty(_Complemento, value)
        End Set
    End Property

    Private _Bairro As String
    Public Property Bairro As String
        Get
            Return _Bairro
        End Get
        Set(value As String)
            SetProperty(_Bairro, value)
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

    Private _Estado As String
    Public Property Estado As String
        Get
            Return _Estado
        End Get
        Set(value As String)
            SetProperty(_Estado, value)
        End Set
    End Property

    Private _Ordem_Pais As Integer
    Public Property Ordem_Pais As Integer
        Get
            Return _Ordem_Pais
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Pais, value)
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

    Private _Ordem_Ultimo_Estado_Editado As Integer
    Public Property Ordem_Ultimo_Estado_Editado As Integer
        Get
            Return _Ordem_Ultimo_Estado_Editado
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Ultimo_Estado_Editado, value)
        End Set
    End Property

End Class
