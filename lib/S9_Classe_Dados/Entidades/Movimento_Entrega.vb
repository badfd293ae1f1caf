Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Movimento_Entrega: the delivery of a movement (address, carrier, freight).
''' </summary>
Public Class Movimento_Entrega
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

    Private _Ordem_Movimento As Integer
    Public Property Ordem_Movimento As Integer
        Get
            Return _Ordem_Movimento
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Movimento, value)
        End Set
    End Property

    Private _Tipo_Endereco As String
    Public Property Tipo_Endereco As String
        Get
            Return _Tipo_Endereco
        End Get
        Set(value As String)
            SetProperty(_Tipo_Endereco, value)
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

    Private _CEP As String
    Public Property CEP As String
        Get
            Return _CEP
        End Get
        Set(value As String)
            SetProperty(_CEP, value)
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

    Private _Situacao As String
    Public Property Situacao As String
        Get
            Return _Situacao
        End Get
        Set(value As String)
            SetProperty(_Situacao, value)
        End Set
    End Property

    Private _Pago_Por As String
    Public Property Pago_Por As String
        Get
            Return _Pago_Por
        End Get
        Set(value As String)
            SetProperty(_Pago_Por, value)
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

    Private _Ordem_Transporte As Integer
    Public Property Ordem_Transporte As Integer
        Get
            Return _Ordem_Transporte
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Transporte, value)
        End Set
    End Property

    Private _Ordem_Transportadora As Integer
    Public Property Ordem_Transportadora As Integer
        Get
            Return _Ordem_Transportadora
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Transportadora, value)
        End Set
    End Property

    Private _Valor_Frete As Decimal
    Public Property Valor_Frete As Decimal
        Get
            Return _Valor_Frete
        End Get
        Set(value As Decimal)
            SetProperty(_Valor_Frete, value)
        End Set
    End Property

End Class
