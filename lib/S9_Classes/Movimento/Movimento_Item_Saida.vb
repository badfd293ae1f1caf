Imports S9_Classe_Dados

''' <summary>
''' An item of an exit movement (sale, service order, transfer): the price table and product of the
''' item, and the serial number or lot it leaves with.
''' </summary>
Public Class Movimento_Item_Saida
    Inherits Movimento_Item

    Private _Serie As String = ""
    Private _Lote As String = ""

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(Linha As View_Movimento_Prod_Serv)
        MyBase.New(Linha)
    End Sub

    Public Sub New(Controlador_Movimento_Item As Classe_Movimento_Item)
        MyBase.New(Controlador_Movimento_Item)
    End Sub

    ''' <summary>The price table the item's price came from.</summary>
    Public Property Ordem_Preco As Integer
        Get
            Return Linha_Banco_Dados.Ordem_Tabela_Preco
        End Get
        Set(value As Integer)
            Ordem_Tabela_Preco = value
            Envia_Propriedade_Alterada("Ordem_Preco")
        End Set
    End Property

    Public Property Ordem_Prod_Serv As Integer?
        Get
            Return Linha_Banco_Dados.Ordem_Prod_Serv
        End Get
        Set(value As Integer?)
            Linha_Banco_Dados.Ordem_Prod_Serv = value
            Envia_Propriedade_Alterada("Ordem_Prod_Serv")
        End Set
    End Property

    ''' <summary>The serial number informed for the item (a product controlled by serial number).</summary>
    Public Property Serie As String
        Get
            Return _Serie
        End Get
        Set(value As String)
            SetProperty(_Serie, value)
        End Set
    End Property

    ''' <summary>The lot informed for the item (a product controlled by lot).</summary>
    Public Property Lote As String
        Get
            Return _Lote
        End Get
        Set(value As String)
            SetProperty(_Lote, value)
        End Set
    End Property

End Class
