Imports JaltaRio_Classe_Dados

''' <summary>
''' One size of a grid product for the colour chosen in the grid entry (Classe_Digita_Grade.Lista_Combinacao): Existe
''' when the product has a grid item of that colour and size (its code in Codigo), and the quantity typed for it.
''' </summary>
Public Class Tamanho_Qtde
    Inherits BindableBase

    Public Property Ordem_Tamanho As Integer
    Public Property Codigo_Tamanho As String
    Public Property Nome_Tamanho As String

    ''' <summary>The code of the grid item of this size and the colour chosen ("" when it does not exist).</summary>
    Public Property Codigo As String = ""

    ''' <summary>Whether the product has this size in the colour chosen; only then a quantity can be typed.</summary>
    Public Property Existe As Boolean

    Private _Quantidade As Decimal
    Public Property Quantidade As Decimal
        Get
            Return _Quantidade
        End Get
        Set(value As Decimal)
            SetProperty(_Quantidade, value)
        End Set
    End Property

End Class
