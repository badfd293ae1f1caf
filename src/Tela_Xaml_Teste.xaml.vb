''' <summary>
''' Code-behind for a XAML screen; it adds no logic of its own.
''' </summary>
Public Class Tela_Xaml_Teste

End Class
