Imports S9_Classes

''' <summary>
''' Help popup whose content is all static XAML text.
''' </summary>
Public Class Ajuda_Protesto_Retirados

End Class
