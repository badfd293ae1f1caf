Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Impostos_Itens_Testes

    <Fact>
    Public Sub Frete_E_Despesas_Rateados_Entre_Os_Produtos_Entram_Na_Base_Do_ICMS()
        Dim Movimento As New Classe_Movimento_Saida_Tela_Saida
        Movimento.Linha = New S9_Classe_Dados.Movimento With {.Frete_Valor_Somado = 7D, .Despesa_Acessoria = 3D}
        Dim Itens = Movimento.Controlador_Itens
        Dim Total_Itens = {100D, 200D, 0D}
        Dim Lista As New List(Of Movimento_Item)
        For Each Valor In Total_Itens
            Dim Item As New Movimento_Item_Saida
            Item.Linha_Banco_Dados.Tipo = "P"
            Item.Quantidade = 1D
            Item.Preco_Unitario = Valor
            Item.Linha_Banco_Dados.ICMS_Normal_Percentual = 18D
            Itens.Lista_Adiciona_Linha(Item)
            Lista.Add(Item)
        Next

        Itens.Configurar_Impostos_Itens()

        Assert.Equal(103.33D, Lista(0).Linha_Banco_Dados.ICMS_Normal_Base)
        Assert.Equal(206.67D, Lista(1).Linha_Banco_Dados.ICMS_Normal_Base)
        Assert.Equal(0D, Lista(2).Linha_Banco_Dados.ICMS_Normal_Base)
        Assert.Equal(18.6D, Lista(0).Linha_Banco_Dados.ICMS_Normal_Valor)
        Assert.Equal({2.33D, 1D, 4.67D, 2D}, {Lista(0).Linha_Banco_Dados.Frete_Valor, Lista(0).Linha_Banco_Dados.Despesa_Acessoria, Lista(1).Linha_Banco_Dados.Frete_Valor, Lista(1).Linha_Banco_Dados.Despesa_Acessoria})

        ' A product removed leaves its share to the one left, and the movement's total is worked out again.
        Itens.Marca_Linha_Excluida(Lista(1))
        Assert.Equal({7D, 3D, 110D}, {Lista(0).Linha_Banco_Dados.Frete_Valor, Lista(0).Linha_Banco_Dados.Despesa_Acessoria, Lista(0).Linha_Banco_Dados.ICMS_Normal_Base})
        Assert.Equal(110D, Movimento.Linha.Preco_Final_Somado)
    End Sub

End Class
