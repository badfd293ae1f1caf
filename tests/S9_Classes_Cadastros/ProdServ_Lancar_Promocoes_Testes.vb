Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class ProdServ_Lancar_Promocoes_Testes

    <Fact>
    Public Sub Preco_promocional_tira_o_desconto_e_arredonda_em_centavos()
        Assert.Equal(8.99D, Classe_ProdServ_Lancar_Promocoes.Preco_Promocional(9.99D, 10D))
        Assert.Equal(11D, Classe_ProdServ_Lancar_Promocoes.Preco_Promocional(10D, -10D))
    End Sub

    <Fact>
    Public Sub Promocao_pede_tabela_e_periodo_que_nao_termina_antes_de_comecar()
        Dim Filtro As New Classe_ProdServ_Lancar_Promocoes.Filtro_Promocao With {.Data_Inicial = New Date(2026, 3, 10), .Data_Final = New Date(2026, 3, 1)}
        Assert.Equal("Tabela de Preços", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Classe_ProdServ_Lancar_Promocoes.Validar(Filtro)).Nome_Campo)
        Filtro.Ordem_Tabela = 2
        Assert.Equal("Datas Inválidas", Assert.Throws(Of Campo_Incorreto)(Sub() Classe_ProdServ_Lancar_Promocoes.Validar(Filtro)).Nome_Campo)
        Filtro.Data_Final = Filtro.Data_Inicial
        Classe_ProdServ_Lancar_Promocoes.Validar(Filtro)
    End Sub

    <Fact>
    Public Sub Venda_toma_a_promocao_lancada_por_ultimo()
        Dim Lidas = Consultas_Traduzidas_Testes.Comandos(Sub() Call New Classe_ProdServ().Buscar_Preco(5, 1, True))
        Assert.Matches("ORDER BY \[\w+\]\.\[Ordem\] DESC", Assert.Single(Lidas, Function(C) C.Contains("[Prod_Serv_Promocao]")))
    End Sub

End Class
