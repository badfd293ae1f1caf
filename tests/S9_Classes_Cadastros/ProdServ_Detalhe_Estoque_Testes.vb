Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class ProdServ_Detalhe_Estoque_Testes

    <Fact>
    Public Sub Estoque_por_filial_e_cor_soma_entradas_tira_saidas_e_lista_toda_filial()
        Dim Movimentacoes As New List(Of Classe_ProdServ_Detalhe_Estoque.Movimentacao) From {
            New Classe_ProdServ_Detalhe_Estoque.Movimentacao With {.Ordem_Filial = 1, .Entrada_Saida = "E", .Ordem_Cor = 4, .Quantidade = 10},
            New Classe_ProdServ_Detalhe_Estoque.Movimentacao With {.Ordem_Filial = 1, .Entrada_Saida = "S", .Ordem_Cor = 4, .Quantidade = 3.456D},
            New Classe_ProdServ_Detalhe_Estoque.Movimentacao With {.Ordem_Filial = 1, .Entrada_Saida = "E", .Ordem_Cor = 5, .Quantidade = 2}}

        Dim Linhas = Classe_ProdServ_Detalhe_Estoque.Saldos(Movimentacoes, {1, 2}, 9, 2)

        Assert.Equal(3, Linhas.Count)
        Assert.Equal(6.54D, Linhas.Single(Function(L) L.Ordem_Cor = 4).Estoque_Atual)
        Assert.Equal(2D, Linhas.Single(Function(L) L.Ordem_Cor = 5).Estoque_Atual)
        Assert.Equal(0D, Linhas.Single(Function(L) L.Ordem_Filial = 2).Estoque_Atual)
        Assert.True(Linhas.All(Function(L) L.Ordem_Prod_Serv = 9))
    End Sub

    ''' <summary>
    ''' The minimum/ideal stock tab reopened lists the 3/4 typed for a branch without a row, in the one row it had, and
    ''' one row is written for the branch.
    ''' </summary>
    <Fact>
    Public Sub Estoque_Minimo_E_Ideal_Digitado_Volta_Ao_Reabrir_A_Aba_Numa_Linha_Por_Filial()
        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Controlador As New Classe_ProdServ_Estoque_Min_Ideal(9)
                Controlador.Pesquisar()
                Dim Linha = Controlador.Lista.Cast(Of View_Prod_Serv_Estoque_Min_Ideal)().Single()
                Linha.Estoque_Minimo = 3D
                Linha.Estoque_Ideal = 4D
                Controlador.Pesquisar()
                Assert.Same(Linha, Controlador.Lista.Cast(Of View_Prod_Serv_Estoque_Min_Ideal)().Single())
                Controlador.Gravar(9)
            End Sub, New Dictionary(Of String, IEnumerable) From {{"Filiais", {New Filiais With {.Ordem = 3, .Codigo = "1", .Nome = "Matriz"}}}})
        Assert.Single(Servidor.Comandos, Function(C) C.StartsWith("INSERT [dbo].[View_Prod_Serv_Estoque_Min_Ideal]"))
    End Sub

End Class
