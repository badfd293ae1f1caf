''' <summary>
''' One product (or, in the daily report, one day) of the reports of sales across branches: what
''' was sold in each chosen branch (Filial_1 to Filial_9, in the order of the branch list) and in
''' all of them.
''' </summary>
Public Class Linha_Vendas_Varias_Filiais

    Public Property Data As Date
    Public Property Codigo As String
    Public Property Nome As String
    Public Property Filial_1 As Decimal
    Public Property Filial_2 As Decimal
    Public Property Filial_3 As Decimal
    Public Property Filial_4 As Decimal
    Public Property Filial_5 As Decimal
    Public Property Filial_6 As Decimal
    Public Property Filial_7 As Decimal
    Public Property Filial_8 As Decimal
    Public Property Filial_9 As Decimal
    Public Property Total As Decimal

End Class
