''' <summary>
''' Base type and named controls come from the XAML's generated partial class.
''' </summary>
Public Class Tela_Contas_Contabeis_Basico

End Class
