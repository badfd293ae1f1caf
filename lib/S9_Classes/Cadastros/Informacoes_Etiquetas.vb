''' <summary>
''' A label sheet model of the print layouts: its code (999: the size of the layout's own grid), the height and width of
''' a label in millimetres and how many labels a row holds.
''' </summary>
Public Class Informacoes_Etiquetas
    Public Property Codigo As Integer
    Public Property Nome As String
    Public Property Altura As Decimal
    Public Property Largura As Decimal
    Public Property Colunas As Integer = 1

    ''' <summary>The lists show the model by its name.</summary>
    Public Overrides Function ToString() As String
        Return Nome
    End Function
End Class
