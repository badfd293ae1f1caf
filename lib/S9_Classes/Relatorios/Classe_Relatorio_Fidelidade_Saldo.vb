''' <summary>A line of the loyalty points balance report: a customer and the points he has.</summary>
Public Class Classe_Relatorio_Fidelidade_Saldo

    Public Property Codigo As String
    Public Property Nome As String
    ''' <summary>The customer's balance: the sum of the points added and taken.</summary>
    Public Property Quantidade_Disponivel As Decimal

End Class
