Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table View_Movimento_Prod_Serv_DI_Adicao: an addition of an import declaration (its number, the
''' sequence of the item in it, the manufacturer, the discount and the drawback act).
''' </summary>
Public Class View_Movimento_Prod_Serv_DI_Adicao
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

    Private _Ordem_Movimento_Prod_Serv_DI As Integer
    Public Property Ordem_Movimento_Prod_Serv_DI As Integer
        Get
            Return _Ordem_Movimento_Prod_Serv_DI
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Movimento_Prod_Serv_DI, value)
        End Set
    End Property

    Private _Numero_Adicao As Integer
    Public Property Numero_Adicao As Integer
        Get
            Return _Numero_Adicao
        End Get
        Set(value As Integer)
            SetProperty(_Numero_Adicao, value)
        End Set
    End Property

    Private _Numero_Sequencia As Integer
    Public Property Numero_Sequencia As Integer
        Get
            Return _Numero_Sequencia
        End Get
        Set(value As Integer)
            SetProperty(_Numero_Sequencia, value)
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

    Private _Fabricantes_Codigo As String
    Public Property Fabricantes_Codigo As String
        Get
            Return _Fabricantes_Codigo
        End Get
        Set(value As String)
            SetProperty(_Fabricantes_Codigo, value)
        End Set
    End Property

    Private _Fabricantes_Nome As String
    Public Property Fabricantes_Nome As String
        Get
            Return _Fabricantes_Nome
        End Get
        Set(value As String)
            SetProperty(_Fabricantes_Nome, value)
        End Set
    End Property

    Private _Desconto As Decimal
    Public Property Desconto As Decimal
        Get
            Return _Desconto
        End Get
        Set(value As Decimal)
            SetProperty(_Desconto, value)
        End Set
    End Property

    Private _Numero_Drawback As String
    Public Property Numero_Drawback As String
        Get
            Return _Numero_Drawback
        End Get
        Set(value As String)
            SetProperty(_Numero_Drawback, value)
        End Set
    End Property

End Class
