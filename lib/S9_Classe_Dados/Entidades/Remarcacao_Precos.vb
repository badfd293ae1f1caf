Imports JaltaRio_Classe_Dados

''' <summary>
''' A saved price re-marking (J012): its name, the product filters it applies to (a product, class, subclass,
''' group, family, the three searches, maker, supplier, currency, branch; 0: any) and whether the products are
''' reviewed one by one (Confirmar_Remarcacao) before the new prices are written. Its rules are
''' View_Remarcacao_Precos_Regras.
''' </summary>
Public Class Remarcacao_Precos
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

    Private _Nome As String
    Public Property Nome As String
        Get
            Return _Nome
        End Get
        Set(value As String)
            SetProperty(_Nome, value)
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

    Private _Ordem_Classe As Integer
    Public Property Ordem_Classe As Integer
        Get
            Return _Ordem_Classe
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Classe, value)
        End Set
    End Property

    Private _Ordem_Subclasse As Integer
    Public Property Ordem_Subclasse As Integer
        Get
            Return _Ordem_Subclasse
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Subclasse, value)
        End Set
    End Property

    Private _Ordem_Grupo As Integer
    Public Property Ordem_Grupo As Integer
        Get
            Return _Ordem_Grupo
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Grupo, value)
        End Set
    End Property

    Private _Ordem_Familia As Integer
    Public Property Ordem_Familia As Integer
        Get
            Return _Ordem_Familia
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Familia, value)
        End Set
    End Property

    Private _Ordem_Pesquisa1 As Integer
    Public Property Ordem_Pesquisa1 As Integer
        Get
            Return _Ordem_Pesquisa1
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Pesquisa1, value)
        End Set
    End Property

    Private _Ordem_Pesquisa2 As Integer
    Public Property Ordem_Pesquisa2 As Integer
        Get
            Return _Ordem_Pesquisa2
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Pesquisa2, value)
        End Set
    End Property

    Private _Ordem_Pesquisa3 As Integer
    Public Property Ordem_Pesquisa3 As Integer
        Get
            Return _Ordem_Pesquisa3
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Pesquisa3, value)
        End Set
    End Property

    Private _Ordem_Fabricante As Integer
    Public Property Ordem_Fabricante As Integer
        Get
            Return _Ordem_Fabricante
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Fabricante, value)
        End Set
    End Property

    Private _Ordem_Fornecedor As Integer
    Public Property Ordem_Fornecedor As Integer
        Get
            Return _Ordem_Fornecedor
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Fornecedor, value)
        End Set
    End Property

    Private _Ordem_Moeda As Integer
    Public Property Ordem_Moeda As Integer
        Get
            Return _Ordem_Moeda
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Moeda, value)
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

    Private _Confirmar_Remarcacao As Boolean
    Public Property Confirmar_Remarcacao As Boolean
        Get
            Return _Confirmar_Remarcacao
        End Get
        Set(value As Boolean)
            SetProperty(_Confirmar_Remarcacao, value)
        End Set
    End Property

End Class
