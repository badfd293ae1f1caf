''' <summary>
''' The collection side of the customers register report. The screen keeps one for the report but
''' reads nothing from it, so it holds no member.
''' </summary>
Public Class Classe_Cli_For_Cobranca_Relatorio
End Class
