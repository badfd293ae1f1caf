''' <summary>
''' Code-behind for its XAML view, adding no members or handlers.
''' </summary>
Public Class Ajuda_Plano_Contas_C_P

End Class
