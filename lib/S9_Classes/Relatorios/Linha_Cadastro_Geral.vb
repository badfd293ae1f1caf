''' <summary>A line of the general report: the code and name of what is listed, with its description, date and value when it has them.</summary>
Public Class Linha_Cadastro_Geral
    Public Property Codigo As String
    Public Property Nome As String
    Public Property Descricao As String
    Public Property Data As Date?
    Public Property Valor As Decimal?
End Class
