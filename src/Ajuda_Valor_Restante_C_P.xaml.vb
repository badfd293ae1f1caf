''' <summary>
''' Code-behind for its XAML view, adding no members or handlers.
''' </summary>
Public Class Ajuda_Valor_Restante_C_P

End Class
