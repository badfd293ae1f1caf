Imports System.Windows
Imports S9_Classes
Imports S9_Funcoes

''' <summary>
''' No members are declared here. This code-behind adds nothing to the screen.
''' </summary>
Partial Public Class Tela_Rel_Cli_For_Credito
End Class
