''' <summary>
''' A product of a price re-marking's XML file (Classe_Remarcacao_Preco_Lista_Produtos.Gravar_XML): its current price in
''' the file's price list (Preco) and the price it had when the file was written (Preco_At_Remarcacao), which is written
''' back when it stays marked (Remarcar).
''' </summary>
Public Class Produto_Remarcacao_XML
    Inherits JaltaRio_Classe_Dados.BindableBase

    Private _Remarcar As Boolean = True

    Public Property Ordem As Integer
    Public Property Codigo As String
    Public Property Produto As String
    Public Property Preco As Decimal
    Public Property Preco_At_Remarcacao As Decimal

    Public Property Remarcar As Boolean
        Get
            Return _Remarcar
        End Get
        Set(value As Boolean)
            SetProperty(_Remarcar, value)
        End Set
    End Property

End Class
