''' <summary>A period of the reports of sales over several periods: its first and last day.</summary>
Public Class Classe_Vendas_Por_Periodo_Relatorio_Datas

    Public Property Data_Inicial As Date?
    Public Property Data_Final As Date?

    ''' <summary>The period as the lists of periods show it: "01/03/2026 a 31/03/2026".</summary>
    Public Overrides Function ToString() As String
        Return If(Data_Inicial.HasValue, Data_Inicial.Value.ToString("dd/MM/yyyy"), "") & " a " & If(Data_Final.HasValue, Data_Final.Value.ToString("dd/MM/yyyy"), "")
    End Function

End Class
