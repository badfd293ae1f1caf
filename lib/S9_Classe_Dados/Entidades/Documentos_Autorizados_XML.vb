Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Documentos_Autorizados_XML: a person or company (Tipo "J": CNPJ, "F": CPF)
''' authorised to download the NF-e XML of the customer/supplier (Origem "C") or carrier ("T")
''' of key Ordem_Origem.
''' </summary>
Public Class Documentos_Autorizados_XML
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

    Private _Origem As String
    Public Property Origem As String
        Get
            Return _Origem
        End Get
        Set(value As String)
            SetProperty(_Origem, value)
        End Set
    End Property

    Private _Ordem_Origem As Integer
    Public Property Ordem_Origem As Integer
        Get
            Return _Ordem_Origem
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Origem, value)
        End Set
    End Property

    Private _Tipo As String
    Public Property Tipo As String
        Get
            Return _Tipo
        End Get
        Set(value As String)
            SetProperty(_Tipo, value)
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

    Private _CPF As String
    Public Property CPF As String
        Get
            Return _CPF
        End Get
        Set(value As String)
            SetProperty(_CPF, value)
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

End Class
