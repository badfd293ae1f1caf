''' <summary>
''' Code-behind class for its XAML view, adding no logic beyond the markup.
''' </summary>
Public Class Ajuda_Campos_Detalhes

End Class
