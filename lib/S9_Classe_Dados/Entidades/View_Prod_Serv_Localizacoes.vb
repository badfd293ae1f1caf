Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table View_Prod_Serv_Localizacoes: where a product (Ordem_Prod_Serv) is kept in a branch
''' (Ordem_Filial): its location there (Ordem_Localizacao).
''' </summary>
Public Class View_Prod_Serv_Localizacoes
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

    Private _Ordem_Localizacao As Integer
    Public Property Ordem_Localizacao As Integer
        Get
            Return _Ordem_Localizacao
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Localizacao, value)
        End Set
    End Property

End Class
