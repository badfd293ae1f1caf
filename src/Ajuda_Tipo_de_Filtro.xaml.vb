''' <summary>
''' Code-behind class for a XAML view; it declares nothing beyond itself.
''' </summary>
Public Class Ajuda_Tipo_de_Filtro
End Class
