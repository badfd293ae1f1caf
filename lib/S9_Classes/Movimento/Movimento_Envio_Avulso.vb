Imports JaltaRio_Classe_Dados

''' <summary>
''' A sale as the shipments screen lists it (DAO_Movimentos.Buscar_Movimentos_V2): its sequence, date and customer, with
''' the shipping data recorded for it (Movimento_Dados_Envio), which Classe_Envio_Avulso.Atualizar_Dados_Envio_Saida writes.
''' </summary>
Public Class Movimento_Envio_Avulso
    Inherits BindableBase

    Private _Ordem_Movimento As Integer
    Public Property Ordem_Movimento As Integer
        Get
            Return _Ordem_Movimento
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Movimento, value)
        End Set
    End Property

    Private _Sequencia As Integer
    Public Property Sequencia As Integer
        Get
            Return _Sequencia
        End Get
        Set(value As Integer)
            SetProperty(_Sequencia, value)
        End Set
    End Property

    Private _Data As Date?
    Public Property Data As Date?
        Get
            Return _Data
        End Get
        Set(value As Date?)
            SetProperty(_Data, value)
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
