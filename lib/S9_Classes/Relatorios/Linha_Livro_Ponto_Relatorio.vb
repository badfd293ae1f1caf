''' <summary>A day of an employee in the time book report: the times clocked and the hours worked.</summary>
Public Class Linha_Livro_Ponto_Relatorio

    Public Property Funcionario As String
    Public Property Data As Date?
    Public Property Entrada_Manha As String
    Public Property Saida_Manha As String
    Public Property Entrada_Tarde As String
    Public Property Saida_Tarde As String
    Public Property Entrada_Noite As String
    Public Property Saida_Noite As String
    Public Property Entrada_Extra As String
    Public Property Saida_Extra As String
    ''' <summary>The hours worked on the day (hours and fractions of an hour).</summary>
    Public Property Horas As Decimal

End Class
