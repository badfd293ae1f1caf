''' <summary>
''' A customer/supplier the inactivation routine found: its key, code, name and the date of its
''' last movement (none: it never bought).
''' </summary>
Public Class Classe_Inativar_Cli_For_Linhas

    Public Property Ordem As Integer
    Public Property Codigo As String
    Public Property Nome As String
    Public Property Data_Ultima_Compra As Date?

    Public Overrides Function ToString() As String
        Return Codigo & " - " & Nome & If(Data_Ultima_Compra.HasValue, "  (última compra em " & Data_Ultima_Compra.Value.ToString("dd/MM/yyyy") & ")", "  (sem compras)")
    End Function

End Class
