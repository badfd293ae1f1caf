' Declares two parameterless delegate types, plus one nested in Tela_Cli_For that takes a Cli_For.
Imports S9_Classe_Dados

Public Delegate Sub Editar_TerminouEventHandler()

Public Delegate Sub Fechou_TelaEventHandler()

Partial Public Class Tela_Cli_For
    Inherits System.Windows.Controls.UserControl


    Public Delegate Sub Gravou_Cli_ForEventHandler(ByVal Cli_For As Cli_For)

End Class
