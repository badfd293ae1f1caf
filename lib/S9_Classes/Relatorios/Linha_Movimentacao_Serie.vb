''' <summary>A movement of a serial number of a product as the report of serial numbers prints it.</summary>
Public Class Linha_Movimentacao_Serie

    Public Property Serie As String
    Public Property Data As Date?
    Public Property Tipo As String
    Public Property Sequencia As Integer
    Public Property Cli_For As String

End Class
