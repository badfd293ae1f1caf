''' <summary>One of the six supplier codes of a product (Cod_Fornec1 to Cod_Fornec6) the inventory can print instead of its own code.</summary>
Public Class Codigo_Trocar_Inventario

    Public Property Tipo_Codigo_Trocar As Integer
    Public Property Nome As String

End Class
