Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Envio_Avulso: a shipment sent apart from any movement (recipient and address, contents, how it
''' was sent, its shipping number and date).
''' </summary>
Public Class Envio_Avulso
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

    Private _Destinatario As String
    Public Property Destinatario As String
        Get
            Return _Destinatario
        End Get
        Set(value As String)
            SetProperty(_Destinatario, value)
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

    Private _UF As String
    Public Property UF As String
        Get
            Return _UF
        End Get
        Set(value As String)
            SetProperty(_UF, value)
        End Set
    End Property

    Private _Conteudo As String
    Public Property Conteudo As String
        Get
            Return _Conteudo
        End Get
        Set(value As String)
            SetProperty(_Conteudo, value)
        End Set
    End Property

    Private _Modo_Envio As String
    Public Property Modo_Envio As String
        Get
            Return _Modo_Envio
        End Get
        Set(value As String)
            SetProperty(_Modo_Envio, value)
        End Set
    End Property

    Private _Numero_Envio As String
    Public Property Numero_Envio As String
        Get
            Return _Numero_Envio
        End Get
        Set(value As String)
            SetProperty(_Numero_Envio, value)
        End Set
    End Property

    Private _Data_Envio As Date?
    Public Property Data_Envio As Date?
        Get
            Return _Data_Envio
        End Get
        Set(value As Date?)
            SetProperty(_Data_Envio, value)
        End Set
    End Property

End Class
