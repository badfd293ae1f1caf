''' <summary>
''' Code-behind with no members of its own for this note data control.
''' </summary>
Public Class UC_NFe_Complementar_Dados_Nota


End Class
