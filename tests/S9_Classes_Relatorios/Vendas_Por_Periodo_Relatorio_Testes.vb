Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Vendas_Por_Periodo_Relatorio_Testes

    Private Shared Function Item(Venda As Integer, Codigo As String, Quantidade As Decimal, Valor As Decimal) As View_Movimento_Prod_Serv
        Return New View_Movimento_Prod_Serv With {.Ordem_Movimento = Venda, .Codigo = Codigo, .Nome = "Produto " & Codigo, .Quantidade = Quantidade, .Preco_Total_Com_Desconto = Valor}
    End Function

    <Fact>
    Public Sub Cada_Periodo_Lista_Os_Produtos_Vendidos_Nele()
        Dim Relatorio As New Classe_Vendas_Por_Periodo_Relatorio
        Relatorio.Adicionar_Datas(New Classe_Vendas_Por_Periodo_Relatorio_Datas With {.Data_Inicial = #3/1/2026#, .Data_Final = #3/31/2026#})
        Relatorio.Adicionar_Datas(New Classe_Vendas_Por_Periodo_Relatorio_Datas With {.Data_Inicial = #1/1/2026#, .Data_Final = #1/31/2026#})
        Dim Vendas = {New Movimento With {.Ordem = 1, .Data = #1/31/2026 6:00:00 PM#}, New Movimento With {.Ordem = 2, .Data = #2/1/2026#},
                      New Movimento With {.Ordem = 3, .Data = #3/1/2026#}, New Movimento With {.Ordem = 4, .Data = #3/31/2026 11:00:00 PM#}}
        Dim Itens = {Item(1, "B", 1D, 10D), Item(2, "B", 9D, 99D), Item(3, "B", 2D, 20D), Item(4, "A", 1D, 5D), Item(4, "B", 3D, 30D)}

        Dim Linhas = Relatorio.Totalizar(Vendas, Itens)

        Assert.Equal({"01/03/2026 a 31/03/2026", "01/03/2026 a 31/03/2026", "01/01/2026 a 31/01/2026"}, Linhas.Select(Function(L) L.Periodo))
        Assert.Equal({"A - Produto A", "B - Produto B", "B - Produto B"}, Linhas.Select(Function(L) L.Produto))
        Assert.Equal({1D, 5D, 1D}, Linhas.Select(Function(L) L.Quantidade))
        Assert.Equal({5D, 50D, 10D}, Linhas.Select(Function(L) L.Valor))
    End Sub

    ''' <summary>The order, grouping, kind and code shown chosen reach the lines: by value, under each product, or one line per period.</summary>
    <Fact>
    Public Sub Ordem_Agrupamento_Tipo_E_Codigo_Escolhidos_Montam_As_Linhas()
        Dim Relatorio As New Classe_Vendas_Por_Periodo_Relatorio With {.Ordem = "Valor"}
        Relatorio.Adicionar_Datas(New Classe_Vendas_Por_Periodo_Relatorio_Datas With {.Data_Inicial = #1/1/2026#, .Data_Final = #1/31/2026#})
        Relatorio.Adicionar_Datas(New Classe_Vendas_Por_Periodo_Relatorio_Datas With {.Data_Inicial = #2/1/2026#, .Data_Final = #2/28/2026#})
        Dim Vendas = {New Movimento With {.Ordem = 1, .Data = #1/10/2026#}, New Movimento With {.Ordem = 2, .Data = #2/10/2026#}}
        Dim Itens = {Item(1, "A", 1D, 5D), Item(1, "B", 1D, 50D), Item(2, "A", 2D, 10D)}
        Dim Codigos As New Dictionary(Of String, String) From {{"B", "F-77"}}

        Assert.Equal({"F-77 - Produto B", "A - Produto A", "A - Produto A"}, Relatorio.Totalizar(Vendas, Itens, Codigos).Select(Function(L) L.Produto))

        Relatorio.Agrupamento = "Produto"
        Relatorio.Ordem = "Nome"
        Assert.Equal({"A|01/01/2026 a 31/01/2026", "A|01/02/2026 a 28/02/2026", "B|01/01/2026 a 31/01/2026"},
                     Relatorio.Totalizar(Vendas, Itens).Select(Function(L) L.Codigo & "|" & L.Periodo))

        Relatorio.Tipo = "Sintético"
        Assert.Equal({55D, 10D}, Relatorio.Totalizar(Vendas, Itens).Select(Function(L) L.Valor))
    End Sub

    <Fact>
    Public Sub Sem_Periodo_Nao_Pesquisa()
        Dim Relatorio As New Classe_Vendas_Por_Periodo_Relatorio
        Assert.Equal("Datas", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Relatorio.Pesquisar_Vendas()).Nome_Campo)
    End Sub

End Class
