Imports S9_Classe_Dados

''' <summary>
''' An item of an entry movement (purchase, return): the product it brings in.
''' </summary>
Public Class Movimento_Item_Entrada
    Inherits Movimento_Item

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(Linha As View_Movimento_Prod_Serv)
        MyBase.New(Linha)
    End Sub

    Public Sub New(Controlador_Movimento_Item As Classe_Movimento_Item)
        MyBase.New(Controlador_Movimento_Item)
    End Sub

    Public Property Ordem_Prod_Serv As Integer?
        Get
            Return Linha_Banco_Dados.Ordem_Prod_Serv
        End Get
        Set(value As Integer?)
            Linha_Banco_Dados.Ordem_Prod_Serv = value
            Envia_Propriedade_Alterada("Ordem_Prod_Serv")
        End Set
    End Property

End Class
