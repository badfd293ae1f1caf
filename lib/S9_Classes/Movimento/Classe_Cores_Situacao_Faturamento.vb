''' <summary>
''' Placed by the concluded/not concluded service orders report among its resources; the report reads nothing from it.
''' </summary>
Public Class Classe_Cores_Situacao_Faturamento
End Class
