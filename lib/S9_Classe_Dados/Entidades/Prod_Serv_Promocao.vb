Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Prod_Serv_Promocao.
''' </summary>
Public Class Prod_Serv_Promocao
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

    Private _Ordem_Prod_Serv As Integer
    Public Property Ordem_Prod_Serv As Integer
        Get
            Return _Ordem_Prod_Serv
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Prod_Serv, value)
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

    Private _Ordem_Tabela_Preco As Integer
    Public Property Ordem_Tabela_Preco As Integer
        Get
            Return _Ordem_Tabela_Preco
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Tabela_Preco, value)
        End Set
    End Property

    Private _Data_Inicial As Date?
    Public Property Data_Inicial As Date?
        Get
            Return _Data_Inicial
        End Get
        Set(value As Date?)
            SetProperty(_Data_Inicial, value)
        End Set
    End Property

    Private _Data_Final As Date?
    Public Property Data_Final As Date?
        Get
            Return _Data_Final
        End Get
        Set(value As Date?)
            SetProperty(_Data_Final, value)
        End Set
    End Property

    Private _Preco As Decimal
    Public Property Preco As Decimal
        Get
            Return _Preco
        End Get
        Set(value As Decimal)
            SetProperty(_Preco, value)
        End Set
    End Property

End Class
