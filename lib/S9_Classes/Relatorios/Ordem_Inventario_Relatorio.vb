''' <summary>An order of the inventory report's products (Classe_Inventario_Relatorio.Tipo_Ordem): by name or by code.</summary>
Public Class Ordem_Inventario_Relatorio

    Public Property Codigo_Ordenacao As Integer
    Public Property Nome As String

End Class
