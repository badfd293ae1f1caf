''' <summary>
''' A label waiting to be printed as the label list shows it: the label (Ordem) with its product, colour, size, batch,
''' quantity and branch.
''' </summary>
Public Class Etiquetas_Pendentes_Grid
    Public Property Ordem As Integer
    Public Property Prod_Serv_Codigo As String
    Public Property Prod_Serv_Nome As String
    Public Property Cor_Codigo As String
    Public Property Cor_Nome As String
    Public Property Tamanho_Codigo As String
    Public Property Tamanho_Nome As String
    Public Property Lote As String
    Public Property Quantidade As Decimal
    Public Property Filial_Codigo As String
    Public Property Filial_Nome As String
End Class
