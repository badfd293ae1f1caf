Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class ProdServ_Alteracoes_Testes

    <Fact>
    Public Sub Troca_de_classe_de_imposto_alcanca_so_os_filtrados_que_ainda_nao_a_tem_e_mantem_a_classe_em_branco()
        Dim Produtos As New List(Of Prod_Serv) From {
            New Prod_Serv With {.Ordem = 1, .Ordem_Classe = 5, .Ordem_Classe_Imposto_Saida = 7, .Ordem_Classe_Imposto_Entrada = 3},
            New Prod_Serv With {.Ordem = 2, .Ordem_Classe = 5, .Ordem_Classe_Imposto_Saida = 9, .Ordem_Classe_Imposto_Entrada = 3},
            New Prod_Serv With {.Ordem = 3, .Ordem_Classe = 6, .Ordem_Classe_Imposto_Saida = 9, .Ordem_Classe_Imposto_Entrada = 3}}
        Dim Alteracao As New Alteracao_Prod_Serv With {.Ordem_Classe = 5, .Alteracao = Classe_ProdServ_Alteracoes.Alteracao_Classe_Imposto, .Nova_Classe_Imposto_Saida = 7}

        Dim Alcancados = Alteracao.Filtrar(Produtos.AsQueryable()).ToList()
        Assert.Equal({2}, Alcancados.Select(Function(P) P.Ordem))

        Alteracao.Aplicar(Alcancados(0))
        Assert.Equal(7, Produtos(1).Ordem_Classe_Imposto_Saida)
        Assert.Equal(3, Produtos(1).Ordem_Classe_Imposto_Entrada)
    End Sub

End Class
