Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Logs_Relatorio_Testes

    <Fact>
    Public Sub Log_Sintetico_Conta_Por_Funcionario_E_Modulo_Os_Maiores_Primeiro()
        Dim Logs = {New Log_Geral With {.Ordem_Funcionario = 1, .Modulo = "Caixa"}, New Log_Geral With {.Ordem_Funcionario = 2, .Modulo = "Caixa"},
                    New Log_Geral With {.Ordem_Funcionario = 2, .Modulo = "Caixa"}, New Log_Geral With {.Ordem_Funcionario = 2, .Modulo = "Estoque"}}

        Dim Resumo = Classe_Logs_Relatorio.Resumir(Logs, New Dictionary(Of Integer, String) From {{1, "ANA"}, {2, "BIA"}})

        Assert.Equal({"BIA", "ANA", "BIA"}, Resumo.Select(Function(R) R.Funcionario))
        Assert.Equal({"Caixa", "Caixa", "Estoque"}, Resumo.Select(Function(R) R.Modulo))
        Assert.Equal({2, 1, 1}, Resumo.Select(Function(R) R.Quantidade))
    End Sub

End Class
