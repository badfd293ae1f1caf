Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Alteracao_Preco_Testes

    <Fact>
    Public Sub Preco_da_tabela_2_segue_o_percentual_sobre_a_tabela_1()
        Dim Linha As New View_Prod_Serv_Alteracao_Precos With {.Ordem = 5, .Preco_Tabela1_Atual = 10D, .Preco_Tabela1 = 10D, .Preco_Tabela2_Atual = 11D, .Preco_Tabela2 = 11D, .Percentual_Tabela2 = 10D}
        Dim Lista As New Classe_Alteracao_Preco_Lista_Produtos(New Dictionary(Of Integer, String), {Linha})

        Linha.Preco_Tabela1 = 12.5D
        Assert.Equal(-12D, Linha.Percentual_Tabela2)
        Linha.Percentual_Tabela2 = 8D
        Assert.Equal(13.5D, Linha.Preco_Tabela2)
        Linha.Manter_Percentual = True
        Linha.Preco_Tabela1 = 9.99D
        Assert.Equal(10.79D, Linha.Preco_Tabela2)
        Assert.Equal(9.99D, Lista.Alteracoes(False)(5))
        Assert.Equal(10.79D, Lista.Alteracoes(True)(5))
    End Sub

    <Fact>
    Public Sub Filtro_toma_classe_fornecedor_nota_de_entrada_e_precos_zerados()
        Dim Produtos = {New Prod_Serv With {.Ordem = 1, .Nome = "A", .Ordem_Classe = 3},
                        New Prod_Serv With {.Ordem = 2, .Nome = "B", .Ordem_Classe = 3, .Inativo = True},
                        New Prod_Serv With {.Ordem = 3, .Nome = "C", .Ordem_Classe = 4}}.AsQueryable()
        Dim Fornecedores = {New Prod_Serv_Fornecedores With {.Ordem_Prod_Serv = 2, .Ordem_Cli_For = 7}}.AsQueryable()
        Dim Precos = {New Prod_Serv_Precos With {.Ordem_Prod_Serv = 1, .Ordem_Tabela_Preco = 1, .Preco = 4D}}.AsQueryable()
        Dim Movimentos = {New Movimento With {.Ordem = 1, .Entrada_Saida = "E", .Documento = "123"}}.AsQueryable()
        Dim Itens = {New View_Movimento_Prod_Serv With {.Ordem_Movimento = 1, .Ordem_Prod_Serv = 3}}.AsQueryable()
        Dim Ordens = Function(F As Classe_Alteracao_Preco_Filtro) F.Aplicar(Produtos, Fornecedores, Precos, Itens, Movimentos).Select(Function(P) P.Ordem).ToArray()

        Assert.Equal({1, 2}, Ordens(New Classe_Alteracao_Preco_Filtro With {.Ordem_Classe = 3}))
        Assert.Equal({1}, Ordens(New Classe_Alteracao_Preco_Filtro With {.Ordem_Classe = 3, .Nao_Mostrar_Inativos = True}))
        Assert.Equal({2}, Ordens(New Classe_Alteracao_Preco_Filtro With {.Ordem_Fornecedor = 7}))
        Assert.Equal({3}, Ordens(New Classe_Alteracao_Preco_Filtro With {.Nota_Fiscal_Entrada = " 123 "}))
        Assert.Equal({2, 3}, Ordens(New Classe_Alteracao_Preco_Filtro With {.Ordem_Tabela_Preco1 = 1, .Precos_Zerados = True}))
    End Sub

End Class
