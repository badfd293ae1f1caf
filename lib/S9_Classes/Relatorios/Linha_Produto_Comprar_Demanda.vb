''' <summary>A product of the report of the products to buy by demand: its stock and sales in the branches chosen against its demand.</summary>
Public Class Linha_Produto_Comprar_Demanda
    Inherits Linha_Produto_Comprar

    ''' <summary>What was sold in the short window (the last Trinta_Dias days).</summary>
    Public Property Vendas_Trinta_Dias As Decimal
    ''' <summary>What was sold in the long window (the last Noventa_Dias days).</summary>
    Public Property Vendas_Noventa_Dias As Decimal
    ''' <summary>What sells in a short window: its sales there, or the long window's brought to that length when larger.</summary>
    Public Property Demanda As Decimal
    ''' <summary>The product was ever bought (a purchase entered) in the branches chosen.</summary>
    Public Property Comprado As Boolean

End Class
