Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Prod_Serv_Nat_Rec: the code of the nature of revenue (EFD PIS/COFINS) of a product
''' (Ordem_Prod_Serv) for a PIS/COFINS CST without contribution (04, 05, 06, 07, 08, 09).
''' </summary>
Public Class Prod_Serv_Nat_Rec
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

    Private _CST As String
    Public Property CST As String
        Get
            Return _CST
        End Get
        Set(value As String)
            SetProperty(_CST, value)
        End Set
    End Property

    Private _Codigo_Natureza_Receita As String
    Public Property Codigo_Natureza_Receita As String
        Get
            Return _Codigo_Natureza_Receita
        End Get
        Set(value As String)
            SetProperty(_Codigo_Natureza_Receita, value)
        End Set
    End Property

End Class
