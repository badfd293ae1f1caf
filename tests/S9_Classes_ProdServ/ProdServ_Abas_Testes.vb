Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class ProdServ_Abas_Testes

    <Fact>
    Public Sub Promocao_exige_filial_tabela_periodo_em_ordem_e_preco()
        Dim Promocao As New Prod_Serv_Promocao With {.Ordem_Filial = 1, .Ordem_Tabela_Preco = 2, .Data_Inicial = New Date(2026, 3, 10), .Data_Final = New Date(2026, 3, 1), .Preco = 9.9D}
        Assert.Equal("Data Final", Assert.Throws(Of Campo_Incorreto)(Sub() Classe_ProdServ_Promocional.Validar(Promocao)).Nome_Campo)

        Promocao.Data_Final = New Date(2026, 3, 20)
        Promocao.Ordem_Tabela_Preco = 0
        Assert.Equal("Tabela de Preços", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Classe_ProdServ_Promocional.Validar(Promocao)).Nome_Campo)

        Promocao.Ordem_Tabela_Preco = 2
        Classe_ProdServ_Promocional.Validar(Promocao)
    End Sub

    <Fact>
    Public Sub Fracionamento_exige_outro_produto_e_quantidade()
        Dim Fracionamento As New Prod_Serv_Fracionamento With {.Ordem_Prod_Serv = 5, .Ordem_Prod_Serv_Fracionado = 5, .Quantidade = 12}
        Assert.Equal("Produto Fracionado", Assert.Throws(Of Campo_Incorreto)(Sub() Classe_ProdServ_Fracionamento.Validar(Fracionamento)).Nome_Campo)

        Fracionamento.Ordem_Prod_Serv_Fracionado = 6
        Fracionamento.Quantidade = 0
        Assert.Equal("Quantidade", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Classe_ProdServ_Fracionamento.Validar(Fracionamento)).Nome_Campo)
    End Sub

    ''' <summary>
    ''' The prices tab's grid (View_Prod_Serv_Altera_Precos, read again when announced) gets, on its refresh, a row per price
    ''' table with the current branch and its costs; another product read (P2) takes those rows away until its own refresh.
    ''' </summary>
    <Fact>
    Public Sub Aba_de_precos_lista_uma_linha_por_tabela_com_a_filial_e_os_custos()
        Dim Linhas As IEnumerable = Nothing
        Dim Grade As IEnumerable = Nothing
        Consultas_Traduzidas_Testes.Servidor(Sub()
                                                 Dim Cadastro As New Classe_ProdServ
                                                 AddHandler Cadastro.PropertyChanged, Sub(S, E) If E.PropertyName = "View_Prod_Serv_Altera_Precos" Then Grade = CObj(Cadastro).View_Prod_Serv_Altera_Precos
                                                 Cadastro.Controlador_Precos.Pesquisar(True)
                                                 Linhas = Grade
                                                 Cadastro.Acha1("P2", False)
                                             End Sub, New Dictionary(Of String, IEnumerable) From {
                                                 {"Prod_Serv", {New Prod_Serv With {.Ordem = 5, .Codigo = "P2", .Nome = "Produto 2"}}},
                                                 {"Tabelas_Preco", {New Tabelas_Preco With {.Ordem = 1, .Nome = "Varejo"}, New Tabelas_Preco With {.Ordem = 2, .Nome = "Atacado"}}},
                                                 {"Prod_Serv_Precos", {New Prod_Serv_Precos With {.Ordem_Tabela_Preco = 1, .Preco = 10D}}},
                                                 {"Filiais", {New Filiais With {.Ordem = 3, .Codigo = "001", .Razao_Social = "Matriz"}}},
                                                 {"Prod_Serv_Filial", {New Prod_Serv_Filial With {.Ordem_Filial = 3, .Preco_Custo = 6.2D, .Preco_Custo_Medio = 5.9D}}}})

        Assert.Null(Grade)
        Dim Precos = Linhas.Cast(Of Object)().ToList()
        Assert.Equal({"Varejo", "Atacado"}, Precos.Select(Function(L) CStr(L.Nome_Tabela_Preco)))
        Assert.Equal({10D, 0D}, Precos.Select(Function(L) CDec(L.Preco_Tabela)))
        Assert.All(Precos, Sub(L)
                               Assert.Equal("001", CStr(L.Codigo_Filial))
                               Assert.Equal("Matriz", CStr(L.Razao_Social_Filial))
                               Assert.Equal(5.9D, CDec(L.Preco_Medio))
                               Assert.Equal(6.2D, CDec(L.Ultimo_Preco))
                           End Sub)
    End Sub

End Class
