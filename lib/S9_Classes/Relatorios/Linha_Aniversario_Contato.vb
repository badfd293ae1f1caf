''' <summary>A line of the birthdays report: a contact of a customer or supplier and the day and month of his birthday.</summary>
Public Class Linha_Aniversario_Contato
    Public Property Dia As Short
    Public Property Mes As Short
    Public Property Contato As String
    Public Property Cargo As String
    Public Property Telefone As String
    Public Property Email As String
    Public Property Codigo_Cli_For As String
    Public Property Cli_For As String
End Class
