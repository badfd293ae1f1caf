Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Movimento_Dados_Envio: the shipping data of a sale (Ordem_Movimento): when and how it was sent
''' and its shipping number.
''' </summary>
Public Class Movimento_Dados_Envio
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

    Private _Data_Envio As Date?
    Public Property Data_Envio As Date?
        Get
            Return _Data_Envio
        End Get
        Set(value As Date?)
            SetProperty(_Data_Envio, value)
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

End Class
