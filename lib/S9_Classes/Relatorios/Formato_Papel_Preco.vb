''' <summary>A paper the price list is printed on: its name, the width its columns may take (cm) and whether it lies.</summary>
Public Class Formato_Papel_Preco
    Public Property Tamanho_Nome As String
    Public Property Largura As Decimal
    Public Property Paisagem As Boolean
End Class
