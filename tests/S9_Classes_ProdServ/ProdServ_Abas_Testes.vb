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

End Class
