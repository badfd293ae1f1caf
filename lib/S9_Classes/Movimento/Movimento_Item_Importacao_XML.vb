Imports S9_Classe_Dados

''' <summary>
''' An item of an NF-e being imported into a purchase: the product of the register paired with a
''' product of the XML, with the notice shown on its row (a code naming a grade or edition product
''' without its item, for instance).
''' </summary>
Public Class Movimento_Item_Importacao_XML
    Inherits Movimento_Item_Entrada

    Private _Mensagem_Atencao As String = ""

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(Controlador_Movimento_Item As Classe_Movimento_Item)
        MyBase.New(Controlador_Movimento_Item)
    End Sub

    Public Property Mensagem_Atencao As String
        Get
            Return _Mensagem_Atencao
        End Get
        Set(value As String)
            _Mensagem_Atencao = value
            Envia_Propriedade_Alterada("Mensagem_Atencao")
        End Set
    End Property

End Class
