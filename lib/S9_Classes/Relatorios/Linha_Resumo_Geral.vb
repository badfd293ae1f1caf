''' <summary>One day of the general summary of sales: how many sales and their values.</summary>
Public Class Linha_Resumo_Geral

    Public Property Data As Date
    Public Property Quantidade As Integer
    Public Property Produtos As Decimal
    Public Property Servicos As Decimal
    Public Property Descontos As Decimal
    Public Property Acrescimos As Decimal
    Public Property Total As Decimal

End Class
