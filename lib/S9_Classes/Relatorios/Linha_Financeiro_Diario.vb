''' <summary>
''' One day of the daily finance report: the value of the movements of each kind of operation, the day's difference
''' (exits, the revenues, less entries, the expenses) and the balance at the end of the day.
''' </summary>
Public Class Linha_Financeiro_Diario

    Public Property Data As Date
    Public Property Vendas As Decimal
    Public Property Compras As Decimal
    Public Property TRS As Decimal
    Public Property TRE As Decimal
    Public Property AJS As Decimal
    Public Property AJE As Decimal
    Public Property GRS As Decimal
    Public Property GRE As Decimal
    Public Property EMS As Decimal
    Public Property EME As Decimal
    Public Property Devolucao_Saida As Decimal
    Public Property Devolucao As Decimal
    Public Property Diferenca As Decimal
    Public Property Saldo As Decimal

End Class
