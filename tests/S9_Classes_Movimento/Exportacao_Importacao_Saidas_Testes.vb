Imports System.IO
Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Exportacao_Importacao_Saidas_Testes

    Private Shared Function Movimento(Ordem As Integer, Sequencia As Integer, Filial As Integer, Optional Entrada_Saida As String = "S") As Movimento
        Return New Movimento With {.Ordem = Ordem, .Sequencia = Sequencia, .Ordem_Filial = Filial, .Entrada_Saida = Entrada_Saida, .Data = Date.Today}
    End Function

    Private Shared Function Exportar(Pasta As String, Operacao As Integer, Itens As View_Movimento_Prod_Serv(), Recebimentos As Financeiro_Formas_Recebimento_Pagamento_v2()) As Integer
        Dim Exporta As New Classe_Movimento_Exporta_Saidas With {.Caminho_Exportacao = Pasta, .Seq_Inicial = 2, .Seq_Final = 3}
        Exporta.Detalhe_Filial.Desabilita_Buscas = True
        Exporta.Detalhe_Filial.Valor_Salvar = 1
        Exporta.Detalhe_Operacao.Desabilita_Buscas = True
        Exporta.Detalhe_Operacao.Valor_Salvar = Operacao
        Dim Movimentos = {Movimento(1, 1, 1), Movimento(2, 2, 1), Movimento(3, 3, 2), Movimento(4, 3, 1, "E"), Movimento(5, 3, 1)}
        Dim Pesquisas = {New View_Movimento_Pesquisa With {.Ordem_Movimento = 2, .Ordem_Operacao = 5}, New View_Movimento_Pesquisa With {.Ordem_Movimento = 5, .Ordem_Operacao = 7}}
        Return Exporta.Gravar_Saidas(Movimentos.AsQueryable(), Pesquisas.AsQueryable(), Itens.AsQueryable(), Recebimentos.AsQueryable())
    End Function

    <Fact>
    Public Sub Exporta_Uma_Saida_Por_Arquivo_Da_Filial_Operacao_E_Sequencias()
        Dim Pasta = Path.Combine(Path.GetTempPath(), "Saidas_" & Guid.NewGuid().ToString("N"))
        Try
            Assert.Equal(1, Exportar(Pasta, 5, {}, {}))
            Assert.Equal({"Saida_2.xml"}, Directory.GetFiles(Pasta).Select(Function(A) Path.GetFileName(A)))
        Finally
            Directory.Delete(Pasta, True)
        End Try
    End Sub

    <Fact>
    Public Async Function Importacao_Le_As_Saidas_Exportadas_Com_Itens_E_Recebimentos() As Task
        Dim Pasta = Path.Combine(Path.GetTempPath(), "Saidas_" & Guid.NewGuid().ToString("N"))
        Try
            Exportar(Pasta, 0, {New View_Movimento_Prod_Serv With {.Ordem_Movimento = 2, .Codigo = "A1", .Quantidade = 3}},
                     {New Financeiro_Formas_Recebimento_Pagamento_v2 With {.Ordem_Movimento = 2, .Valor_Total = 10}})
            Dim Importa As New Classe_Movimento_Importa_Saidas With {.Caminho_Importacao = Pasta}
            Await Importa.Prosseguir()

            Assert.Equal({2, 3}, Importa.Lista.Select(Function(A) A.Movimento.Sequencia))
            Assert.Equal("A1", Importa.Lista(0).Itens.Single().Codigo)
            Assert.Equal(10D, Importa.Lista(0).Recebimentos.Single().Valor_Total)
            Importa.Cancelar_Prosseguir()
            Assert.Empty(Importa.Lista)
        Finally
            Directory.Delete(Pasta, True)
        End Try
    End Function

End Class
