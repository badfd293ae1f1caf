''' <summary>The number of log entries of an employee in a module, as the summarised log report prints it.</summary>
Public Class Linha_Resumo_Log

    Public Property Funcionario As String
    Public Property Modulo As String
    Public Property Quantidade As Integer

End Class
