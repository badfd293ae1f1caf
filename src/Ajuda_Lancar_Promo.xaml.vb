''' <summary>
''' Adds no members or handlers, so it gives its XAML view no behaviour of its own.
''' </summary>
Public Class Ajuda_Lancar_Promo
End Class
