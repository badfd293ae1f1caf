Imports S9_Classe_Dados

''' <summary>
''' A customer whose credit form waits for analysis, as the pending credit analysis lists it (Classe_Analise_Credito_Pendente):
''' the form's key (the customer's Ordem) with the customer's code, name, city and credit limit to show.
''' </summary>
Public Class Ficha_Credito_Pendente
    Inherits Cli_For_Ficha_Credito

    Public Property Codigo As String
    Public Property Nome As String
    Public Property Cidade As String
    Public Property Limite_Credito As Decimal

    Public Overrides Function ToString() As String
        Return Codigo & " - " & Nome & If(String.IsNullOrWhiteSpace(Cidade), "", " (" & Cidade & ")") & "   Limite: " & Limite_Credito.ToString("N2")
    End Function

End Class
