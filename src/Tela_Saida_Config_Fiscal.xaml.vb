''' <summary>
''' The code-behind is empty, and the whole screen is defined in XAML.
''' </summary>
Public Class Tela_Configuracoes_Fiscal
End Class
