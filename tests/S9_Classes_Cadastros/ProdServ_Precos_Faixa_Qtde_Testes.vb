Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class ProdServ_Precos_Faixa_Qtde_Testes

    Private Shared Function Faixa(Numero As Integer, De As Decimal, Ate As Decimal, Preco As Decimal) As Prod_Serv_Preco_Faixa_Qtde
        Return New Prod_Serv_Preco_Faixa_Qtde With {.Faixa = Numero, .Qtde_De = De, .Qtde_Ate = Ate, .Preco = Preco}
    End Function

    <Fact>
    Public Sub Faixas_sao_recusadas_fora_de_ordem_nomeando_o_campo()
        Dim Invertida = Assert.Throws(Of Campo_Incorreto)(Sub() Classe_ProdServ_Precos_Faixa_Qtde.Validar({Faixa(1, 1, 10, 5D), Faixa(2, 20, 15, 4D)}))
        Assert.Equal("Até 2", Invertida.Nome_Campo)
        Dim Sobreposta = Assert.Throws(Of Campo_Incorreto)(Sub() Classe_ProdServ_Precos_Faixa_Qtde.Validar({Faixa(1, 1, 10, 5D), Faixa(3, 10, 20, 4D)}))
        Assert.Equal("De 3", Sobreposta.Nome_Campo)
        Classe_ProdServ_Precos_Faixa_Qtde.Validar({Faixa(1, 1, 10, 5D), Faixa(2, 0, 0, 0D), Faixa(3, 11, 20, 4D)})
    End Sub

    <Fact>
    Public Sub Preco_e_o_da_faixa_da_quantidade_e_da_ultima_acima_dela()
        Dim Faixas = {Faixa(1, 1, 10, 5D), Faixa(2, 11, 50, 4.5D), Faixa(3, 0, 0, 1D)}
        Assert.Equal(5D, Classe_ProdServ_Precos_Faixa_Qtde.Preco_Da_Quantidade(Faixas, 3))
        Assert.Equal(4.5D, Classe_ProdServ_Precos_Faixa_Qtde.Preco_Da_Quantidade(Faixas, 11))
        Assert.Equal(4.5D, Classe_ProdServ_Precos_Faixa_Qtde.Preco_Da_Quantidade(Faixas, 80))
        Assert.Null(Classe_ProdServ_Precos_Faixa_Qtde.Preco_Da_Quantidade({Faixa(1, 0, 0, 2D)}, 3))
    End Sub

End Class
