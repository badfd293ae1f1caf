Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Estoque_Vendas_Grade_Relatorio_Testes

    Private Shared Function Novo_Relatorio() As Classe_Estoque_Vendas_Relatorio
        Dim Relatorio As New Classe_Estoque_Vendas_Relatorio With {.Data_Inicial = #3/1/2026#, .Data_Final = #3/31/2026#}
        Relatorio.Detalhe_Filial.Desabilita_Buscas = True
        Relatorio.Detalhe_Filial.Valor_Salvar = 1
        Relatorio.Cores_Selecionadas.Add(New Cores With {.Ordem = 1, .Nome = "AZUL"})
        Relatorio.Tamanhos_Selecionados.Add(New Tamanhos With {.Ordem = 1, .Nome = "P"})
        Relatorio.Tamanhos_Selecionados.Add(New Tamanhos With {.Ordem = 2, .Nome = "M"})
        Return Relatorio
    End Function

    <Fact>
    Public Sub Estoque_E_Vendas_Do_Periodo_Por_Cor_E_Tamanho()
        Dim Movimentos As New List(Of Movimento) From {
            New Movimento With {.Ordem = 1, .Ordem_Filial = 1, .Entrada_Saida = "E", .Data = #2/1/2026#},
            New Movimento With {.Ordem = 2, .Ordem_Filial = 1, .Entrada_Saida = "S", .Data = #2/20/2026#},
            New Movimento With {.Ordem = 3, .Ordem_Filial = 1, .Entrada_Saida = "S", .Data = #3/10/2026#},
            New Movimento With {.Ordem = 4, .Ordem_Filial = 2, .Entrada_Saida = "E", .Data = #3/1/2026#}}
        Dim Itens As New List(Of View_Movimento_Prod_Serv) From {
            New View_Movimento_Prod_Serv With {.Ordem_Movimento = 1, .Ordem_Prod_Serv = 9, .Ordem_Cor = 1, .Ordem_Tamanho = 1, .Quantidade = 10, .Estoque_Efetivado = 10},
            New View_Movimento_Prod_Serv With {.Ordem_Movimento = 1, .Ordem_Prod_Serv = 9, .Ordem_Cor = 1, .Ordem_Tamanho = 2, .Quantidade = 5, .Estoque_Efetivado = 5},
            New View_Movimento_Prod_Serv With {.Ordem_Movimento = 1, .Ordem_Prod_Serv = 9, .Ordem_Cor = 2, .Ordem_Tamanho = 1, .Quantidade = 8, .Estoque_Efetivado = 8},
            New View_Movimento_Prod_Serv With {.Ordem_Movimento = 2, .Ordem_Prod_Serv = 9, .Ordem_Cor = 1, .Ordem_Tamanho = 2, .Quantidade = 2, .Estoque_Efetivado = 2},
            New View_Movimento_Prod_Serv With {.Ordem_Movimento = 3, .Ordem_Prod_Serv = 9, .Ordem_Cor = 1, .Ordem_Tamanho = 1, .Quantidade = 3, .Estoque_Efetivado = 3},
            New View_Movimento_Prod_Serv With {.Ordem_Movimento = 4, .Ordem_Prod_Serv = 9, .Ordem_Cor = 1, .Ordem_Tamanho = 1, .Quantidade = 50, .Estoque_Efetivado = 50}}
        Dim Grades As New List(Of Prod_Serv_Grade) From {
            New Prod_Serv_Grade With {.Ordem_Prod_Serv = 9, .Ordem_Cor = 1, .Ordem_Tamanho = 1},
            New Prod_Serv_Grade With {.Ordem_Prod_Serv = 9, .Ordem_Cor = 1, .Ordem_Tamanho = 2},
            New Prod_Serv_Grade With {.Ordem_Prod_Serv = 9, .Ordem_Cor = 2, .Ordem_Tamanho = 1}}

        Dim Tabela = Novo_Relatorio().Montar_Tabela({New Prod_Serv With {.Ordem = 9, .Codigo = "9", .Nome = "CAMISA"}}, Grades.AsQueryable(),
                                                    Itens.AsQueryable(), Movimentos.AsQueryable())

        Assert.Equal(2, Tabela.Rows.Count)
        Dim Estoque = Tabela.Rows(0), Vendas = Tabela.Rows(1)
        Assert.Equal({"AZUL", "Estoque", "AZUL", "Vendas"}, {Estoque("Cor"), Estoque("Tipo"), Vendas("Cor"), Vendas("Tipo")})
        Assert.Equal({7D, 3D, 10D}, {Estoque("Tamanho_1"), Estoque("Tamanho_2"), Estoque("Total")})
        Assert.Equal({3D, 0D, 3D}, {Vendas("Tamanho_1"), Vendas("Tamanho_2"), Vendas("Total")})
    End Sub

    <Fact>
    Public Sub Mais_Tamanhos_Que_A_Pagina_Comporta_E_Recusado()
        Dim Relatorio = Novo_Relatorio()
        For i = 3 To Classe_Estoque_Vendas_Relatorio.Maximo_Tamanhos + 1
            Relatorio.Tamanhos_Selecionados.Add(New Tamanhos With {.Ordem = i, .Nome = CStr(i)})
        Next
        Dim Erro = Assert.Throws(Of Valor_Fora_Limites)(Sub() Relatorio.Validar())
        Assert.Equal("Tamanho", Erro.Campo)
    End Sub

End Class
