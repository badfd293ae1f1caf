''' <summary>
''' Code-behind for its XAML view, adding no members or handlers.
''' </summary>
Public Class Ajuda_Calcular_Juros_C_P

End Class
