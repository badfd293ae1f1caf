Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Cartoes_Vendedor_Ordem_Testes

    <Fact>
    Public Sub Cartoes_Por_Administradora_E_Pela_Emissao_Na_Ordem_Escolhida()
        Dim Contas = {
            New Financeiro_Contas With {.Ordem = 1, .Codigo_Administradoras_Cartao = "B", .Data_Emissao = #1/3/2026#, .Data_Vencimento = #1/1/2026#},
            New Financeiro_Contas With {.Ordem = 2, .Codigo_Administradoras_Cartao = "A", .Data_Emissao = #1/2/2026#},
            New Financeiro_Contas With {.Ordem = 3, .Codigo_Administradoras_Cartao = "A", .Data_Emissao = #1/5/2026#},
            New Financeiro_Contas With {.Ordem = 4, .Codigo_Administradoras_Cartao = "B", .Data_Emissao = #1/1/2026#, .Data_Vencimento = #1/9/2026#}}
        Dim Relatorio As New Classe_Cartoes_Relatorios

        Assert.Equal({2, 3, 4, 1}, Relatorio.Ordenar(Contas).Select(Function(C) C.Ordem).ToArray())
        Relatorio.Ordem = Classe_Cartao_Credito_Relatorio.Decrescente
        Assert.Equal({3, 2, 1, 4}, Relatorio.Ordenar(Contas).Select(Function(C) C.Ordem).ToArray())
    End Sub

End Class
