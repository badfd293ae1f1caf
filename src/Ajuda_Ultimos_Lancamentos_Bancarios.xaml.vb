Imports S9_Classes
Imports System.Windows
Imports S9_Classe_Dados
''' <summary>
''' Help popup opened from the bank entry history screen's help button.
''' </summary>
Public Class Ajuda_Ultimos_Lancamentos_Bancarios

End Class
