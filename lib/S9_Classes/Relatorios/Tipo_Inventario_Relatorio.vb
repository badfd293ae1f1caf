''' <summary>A layout of the inventory report (Classe_Inventario_Relatorio.Tipo_Rel): a line per product or per class.</summary>
Public Class Tipo_Inventario_Relatorio

    Public Property Tipo_Rel As Integer
    Public Property Nome As String

End Class
