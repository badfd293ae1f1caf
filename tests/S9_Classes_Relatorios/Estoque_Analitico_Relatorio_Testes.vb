Imports S9_Classes
Imports Xunit

Public Class Estoque_Analitico_Relatorio_Testes

    <Fact>
    Public Sub Cada_Mes_Parte_Do_Estoque_Do_Mes_Anterior()
        Dim Meses = Classe_Estoque_Analitico_Relatorio.Meses("P", 5, New Dictionary(Of Integer, Decimal) From {{2, 10}}, New Dictionary(Of Integer, Decimal) From {{3, 4}})
        Assert.Equal(12, Meses.Count)
        Assert.Equal({5D, 15D, 11D, 11D}, Meses.Take(4).Select(Function(M) M.Saldo_Final).ToArray())
        Assert.Equal(15D, Meses(2).Saldo_Inicial)
    End Sub

End Class
