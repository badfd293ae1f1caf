Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Descontos_Acrescimos_Movimento_Testes

    <Fact>
    Public Sub Percentual_E_Valor_Dao_Um_Ao_Outro_E_O_Novo_Total()
        Dim Desconto As New Classe_Novos_Descontos_Acrescimos_Movimento(False) With {.Preco_Total_Prod_Original = 200D}
        Desconto.Novo_Desc_Acr_Percentual_Prod = 10D
        Assert.Equal(20D, Desconto.Novo_Desc_Acr_Valor_Prod)
        Assert.Equal(180D, Desconto.Novo_Preco_Total_Prod)
        Desconto.Novo_Desc_Acr_Valor_Prod = 50D
        Assert.Equal(25D, Desconto.Novo_Desc_Acr_Percentual_Prod)
        Assert.Equal(25D, Desconto.Desconto_Porc_Novo)

        Dim Acrescimo As New Classe_Novos_Descontos_Acrescimos_Movimento(True) With {.Preco_Total_Serv_Original = 200D}
        Acrescimo.Novo_Desc_Acr_Percentual_Serv = 10D
        Assert.Equal(220D, Acrescimo.Novo_Preco_Total_Serv)
        Assert.Equal(10D, Acrescimo.Acrescimo_Porc_Novo)
    End Sub

    <Fact>
    Public Sub Desconto_Acima_De_100_Ou_Do_Total_E_Recusado()
        Dim Desconto As New Classe_Novos_Descontos_Acrescimos_Movimento(False) With {.Preco_Total_Geral_Original = 100D}
        Dim Erro = Assert.Throws(Of Campo_Incorreto)(Sub() Desconto.Novo_Desc_Acr_Percentual_Geral = 101D)
        Assert.Equal("Desconto Incorreto Geral", Erro.Nome_Campo)
        Assert.Throws(Of Campo_Incorreto)(Sub() Desconto.Novo_Desc_Acr_Valor_Geral = 150D)
        Assert.Throws(Of Campo_Incorreto)(Sub() Desconto.Novo_Desc_Acr_Percentual_Geral = -1D)
    End Sub

End Class
