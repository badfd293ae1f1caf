Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Movimento_Entrega_Volumes: a volume of a movement's delivery (quantity, kind, mark, numbering and weights), with its seals.
''' </summary>
Public Class Movimento_Entrega_Volumes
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

    Private _Quantidade As Integer
    Public Property Quantidade As Integer
        Get
            Return _Quantidade
        End Get
        Set(value As Integer)
            SetProperty(_Quantidade, value)
        End Set
    End Property

    Private _Especie As String
    Public Property Especie As String
        Get
            Return _Especie
        End Get
        Set(value As String)
            SetProperty(_Especie, value)
        End Set
    End Property

    Private _Marca As String
    Public Property Marca As String
        Get
            Return _Marca
        End Get
        Set(value As String)
            SetProperty(_Marca, value)
        End Set
    End Property

    Private _Numeracao As String
    Public Property Numeracao As String
        Get
            Return _Numeracao
        End Get
        Set(value As String)
            SetProperty(_Numeracao, value)
        End Set
    End Property

    Private _Peso_Bruto As Decimal
    Public Property Peso_Bruto As Decimal
        Get
            Return _Peso_Bruto
        End Get
        Set(value As Decimal)
            SetProperty(_Peso_Bruto, value)
        End Set
    End Property

    Private _Peso_Liquido As Decimal
    Public Property Peso_Liquido As Decimal
        Get
            Return _Peso_Liquido
        End Get
        Set(value As Decimal)
            SetProperty(_Peso_Liquido, value)
        End Set
    End Property

End Class
