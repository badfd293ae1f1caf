Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Contas_Consumo_Itens.
''' </summary>
Public Class Contas_Consumo_Itens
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

    ''' <summary>The bill (Contas_Consumo) the item belongs to.</summary>
    Private _Ordem_Conta_Consumo As Integer
    Public Property Ordem_Conta_Consumo As Integer
        Get
            Return _Ordem_Conta_Consumo
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Conta_Consumo, value)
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

    Private _Valor_Item As Decimal
    Public Property Valor_Item As Decimal
        Get
            Return _Valor_Item
        End Get
        Set(value As Decimal)
            SetProperty(_Valor_Item, value)
        End Set
    End Property

    Private _CFOP As String
    Public Property CFOP As String
        Get
            Return _CFOP
        End Get
        Set(value As String)
            SetProperty(_CFOP, value)
        End Set
    End Property

    ''' <summary>The nature of the PIS/COFINS credit basis of the item.</summary>
    Private _Natureza_BC As String
    Public Property Natureza_BC As String
        Get
            Return _Natureza_BC
        End Get
        Set(value As String)
            SetProperty(_Natureza_BC, value)
        End Set
    End Property

    Private _CST_ICMS As String
    Public Property CST_ICMS As String
        Get
            Return _CST_ICMS
        End Get
        Set(value As String)
            SetProperty(_CST_ICMS, value)
        End Set
    End Property

    Private _CST_PIS As String
    Public Property CST_PIS As String
        Get
            Return _CST_PIS
        End Get
        Set(value As String)
            SetProperty(_CST_PIS, value)
        End Set
    End Property

    Private _CST_COFINS As String
    Public Property CST_COFINS As String
        Get
            Return _CST_COFINS
        End Get
        Set(value As String)
            SetProperty(_CST_COFINS, value)
        End Set
    End Property

End Class
