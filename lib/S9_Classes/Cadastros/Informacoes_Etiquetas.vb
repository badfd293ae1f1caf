''' <summary>
''' A label model: its code (999 a size of the user's own), its height and width in millimetres
''' and how many labels a row of the sheet or roll holds.
''' </summary>
Public Class Informacoes_Etiquetas

    Public Property Codigo As Integer
    Public Property Altura As Decimal
    Public Property Largura As Decimal
    Public Property Colunas As Integer

End Class
