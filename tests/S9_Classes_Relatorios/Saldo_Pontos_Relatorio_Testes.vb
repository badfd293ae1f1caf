Imports S9_Classe_Dados
Imports S9_Classes.Relatorios_Fidelidade.ViewModel
Imports Xunit

Public Class Saldo_Pontos_Relatorio_Testes

    <Fact>
    Public Sub Saldo_De_Cada_Cliente_Na_Filial_Com_Inativos_So_Quando_Pedidos()
        Dim Clientes = {New Cli_For With {.Ordem = 1, .Codigo = "1", .Nome = "BIA", .Status = 1},
                        New Cli_For With {.Ordem = 2, .Codigo = "2", .Nome = "ANA", .Status = 1},
                        New Cli_For With {.Ordem = 3, .Codigo = "3", .Nome = "CAIO", .Status = 0}}.AsQueryable()
        Dim Pontos = {New Fidelidade_Pontos With {.Ordem_Filial = 1, .Ordem_Cli_For = 1, .Pontos = 500D},
                      New Fidelidade_Pontos With {.Ordem_Filial = 1, .Ordem_Cli_For = 1, .Pontos = -120D},
                      New Fidelidade_Pontos With {.Ordem_Filial = 2, .Ordem_Cli_For = 1, .Pontos = 1000D},
                      New Fidelidade_Pontos With {.Ordem_Filial = 1, .Ordem_Cli_For = 2, .Pontos = 200D},
                      New Fidelidade_Pontos With {.Ordem_Filial = 1, .Ordem_Cli_For = 3, .Pontos = 900D}}.AsQueryable()
        Dim VM As New Relatorio_Saldo_PontosViewModel

        Dim Todas = VM.Montar_Linhas(Pontos, Clientes, 0D, Date.Today)
        Assert.Equal({"ANA", "BIA"}, Todas.Select(Function(L) L.Nome))
        Assert.Equal({200D, 1380D}, Todas.Select(Function(L) L.Quantidade_Disponivel))

        VM.Detalhe_Filial.Chave_Primaria = 1
        VM.Mostrar_Clientes_Inativos = True
        VM.Ordem = Relatorio_Saldo_PontosViewModel.Por_Saldo
        Dim Linhas = VM.Montar_Linhas(Pontos, Clientes, 0D, Date.Today)
        Assert.Equal({"CAIO", "BIA", "ANA"}, Linhas.Select(Function(L) L.Nome))
        Assert.Equal({900D, 380D, 200D}, Linhas.Select(Function(L) L.Quantidade_Disponivel))
    End Sub

End Class
