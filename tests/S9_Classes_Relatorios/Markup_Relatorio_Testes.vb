Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Markup_Relatorio_Testes

    Private Shared Function Controlador() As Classe_Markup_Relatorio
        Dim Markup As New Classe_Markup_Relatorio
        With Markup.Controlador_Classe_Markup_Relatorio_Filtros
            .Tabela1 = Classe_Markup_Relatorio_Filtros.Tabela_Custo
            .Tabela2 = 1
            .Valor2 = 35
            .Valor3 = 70
            .Valor4 = 100
        End With
        Return Markup
    End Function

    <Fact>
    Public Sub Markup_Do_Preco_Sobre_O_Custo_Com_A_Faixa_De_Cor()
        Dim Produtos = {"12", "20", "25", "9", "5"}.Select(Function(Preco, i) New Prod_Serv With {.Ordem = i + 1, .Codigo = CStr(i + 1), .Nome = "P" & Preco}).ToList()
        Dim Custos = Produtos.Where(Function(P) P.Ordem < 5).Select(Function(P) New Prod_Serv_Filial With {.Ordem_Prod_Serv = P.Ordem, .Preco_Custo = 10D})
        Dim Precos = Produtos.Select(Function(P) New Prod_Serv_Precos With {.Ordem_Prod_Serv = P.Ordem, .Ordem_Tabela_Preco = 1, .Preco = CDec(P.Nome.Substring(1))})

        Dim Lista = Controlador().Consultar(Produtos.AsQueryable(), Custos.AsQueryable(), Precos.AsQueryable(), New Prod_Serv_Fornecedores() {}.AsQueryable())

        Assert.Equal({"1 20.00 2", "2 100.00 4", "3 150.00 5", "4 -10.00 1", "5  0"},
                     Lista.Select(Function(L) L.Codigo & " " & If(L.Markup.HasValue, L.Markup.Value.ToString("0.00", Globalization.CultureInfo.InvariantCulture), "") & " " & L.Faixa))
    End Sub

    <Fact>
    Public Sub Faixas_De_Cor_Fora_De_Ordem_Sao_Recusadas_Nomeando_O_Valor()
        Dim Markup = Controlador()
        Markup.Controlador_Classe_Markup_Relatorio_Filtros.chk_Cores = True
        Markup.Controlador_Classe_Markup_Relatorio_Filtros.Valor3 = 30

        Dim Erro = Assert.Throws(Of Campo_Incorreto)(Sub() Markup.Gera_Lista_Final())
        Assert.Equal("Valor 3", Erro.Nome_Campo)
    End Sub

End Class
