''' <summary>A customer, supplier or employee in the register report: its code, name and what the options print of it.</summary>
Public Class Linha_Cli_For_Relatorio

    Public Property Codigo As String
    Public Property Nome As String
    Public Property Situacao As String
    Public Property Documento As String
    Public Property Endereco As String
    Public Property Cidade As String
    Public Property CEP As String
    Public Property Telefone As String
    Public Property Email As String
    Public Property Limite_Credito As Decimal
    Public Property Ultima_Compra As Date?

End Class
