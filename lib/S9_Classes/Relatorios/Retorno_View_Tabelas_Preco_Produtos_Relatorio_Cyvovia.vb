''' <summary>
''' A product of the price list: its code, name, nickname and classification, and its prices in the price tables
''' chosen, in the order they were added (Preco1 to Preco5).
''' </summary>
Public Class Retorno_View_Tabelas_Preco_Produtos_Relatorio_Cyvovia
    Public Property Ordem As Integer
    Public Property Codigo As String
    Public Property Nome As String
    Public Property Apelido As String
    Public Property Classe As String
    Public Property Subclasse As String
    Public Property Grupo As String
    Public Property Familia As String
    Public Property Fabricante As String
    Public Property Preco1 As Decimal
    Public Property Preco2 As Decimal
    Public Property Preco3 As Decimal
    Public Property Preco4 As Decimal
    Public Property Preco5 As Decimal
End Class
