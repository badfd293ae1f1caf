''' <summary>A line of the customer loyalty points report: one points entry of a customer.</summary>
Public Class Classe_Relatorio_Fidelidade_Pontos_Cliente

    ''' <summary>The customer, as "code - name".</summary>
    Public Property Cliente As String
    Public Property Data As Date
    Public Property Descricao As String
    ''' <summary>The points added (above zero) or taken (below zero).</summary>
    Public Property Pontos As Decimal

End Class
