Imports S9_Classes

''' <summary>
''' Help popup whose content is all static XAML text.
''' </summary>
Public Class Ajuda_Financeiro_Diario

End Class
