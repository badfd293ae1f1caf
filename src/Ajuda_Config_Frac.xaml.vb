''' <summary>
''' Code-behind for the help popup declared in XAML; it adds no members.
''' </summary>
Public Class Ajuda_Config_Frac
End Class
