Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Vales_Funcionarios_Relatorios_Testes

    <Fact>
    Public Sub Vales_Do_Tipo_Pela_Data_Escolhida_No_Periodo()
        Dim Vales = {New View_Funcionarios_Vales With {.Descricao = "A", .Data_Lancamento = #3/1/2026#, .Data_Vencimento = #4/1/2026#},
                     New View_Funcionarios_Vales With {.Descricao = "B", .Data_Lancamento = #2/20/2026#, .Data_Vencimento = #3/5/2026#, .Baixado = True, .Data_Baixa = #3/31/2026 5:00:00 PM#},
                     New View_Funcionarios_Vales With {.Descricao = "C", .Data_Lancamento = #3/31/2026 9:00:00 AM#, .Data_Vencimento = #3/31/2026#}}
        Dim Descricoes = Function(Tipo As Tipo_Vale_Relatorio, Filtrado As Integer) _
                             Classe_Vales_De_Funcionarios_Relatorio.Escolher(Vales, Tipo, Filtrado, #3/1/2026#, #3/31/2026#).Select(Function(V) V.Descricao).ToArray()

        Assert.Equal({"A", "C"}, Descricoes(Tipo_Vale_Relatorio.Todos, 0))
        Assert.Equal({"B", "C"}, Descricoes(Tipo_Vale_Relatorio.Todos, 1))
        Assert.Equal({"C"}, Descricoes(Tipo_Vale_Relatorio.Em_Aberto, 1))
        Assert.Equal({"B"}, Descricoes(Tipo_Vale_Relatorio.Baixados, 2))
        Assert.Empty(Descricoes(Tipo_Vale_Relatorio.Baixados, 0))
    End Sub

End Class
