Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Fidelidade_Pontos: an entry of a customer's loyalty points, made at a branch on a day. Pontos is
''' signed: above zero the points were added to the customer, below zero taken from him.
''' </summary>
Public Class Fidelidade_Pontos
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

    Private _Ordem_Filial As Integer
    Public Property Ordem_Filial As Integer
        Get
            Return _Ordem_Filial
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Filial, value)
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

    ''' <summary>The day of the entry.</summary>
    Private _Data As Date
    Public Property Data As Date
        Get
            Return _Data
        End Get
        Set(value As Date)
            SetProperty(_Data, value)
        End Set
    End Property

    ''' <summary>The points added (above zero) or taken (below zero).</summary>
    Private _Pontos As Decimal
    Public Property Pontos As Decimal
        Get
            Return _Pontos
        End Get
        Set(value As Decimal)
            SetProperty(_Pontos, value)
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

End Class
