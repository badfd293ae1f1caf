Imports S9_Classes
Imports Xunit

Public Class Hub_Entrada_Custo_Venda_Testes

    <Fact>
    Public Sub Custo_Da_Entrada_Soma_Frete_E_Despesas_E_Credita_ICMS_Conforme_O_Calculo()
        Dim Item As New Classe_Tela_Calculo_Custo_Venda_Entrada.Item_Custo_Venda With {
            .Quantidade = 10, .Valor_Produtos = 100, .Frete = 10, .Despesas_Acessorias = 5, .ICMS_Recuperar = 15,
            .Preco_Venda = 20, .Ultimo_Custo = 8, .Custo_Medio = 12.5D, .Custos_Anteriores = New List(Of Decimal) From {8, 12}}
        Item.Calcular(Classe_Tela_Calculo_Custo_Venda_Entrada.Calculo_Com_Credito)
        Assert.Equal(10D, Item.Custo_Calculado)
        Assert.Equal(100D, Item.Markup_Calculado)
        Assert.Equal(25D, Item.Ultimate)
        Assert.Equal(-20D, Item.Media)
        Assert.Equal(20D, Item.Desvio_Padrao)
        Item.Calcular(Classe_Tela_Calculo_Custo_Venda_Entrada.Calculo_Sem_Credito)
        Assert.Equal(11.5D, Item.Custo_Calculado)
    End Sub

    <Fact>
    Public Sub Sem_Quantidade_Ou_Sem_Base_Nao_Ha_Custo_Nem_Variacao()
        Assert.Equal(0D, Classe_Tela_Calculo_Custo_Venda_Entrada.Custo_Unitario(100, 0, 0, 0, 0))
        Assert.Equal(0D, Classe_Tela_Calculo_Custo_Venda_Entrada.Variacao_Percentual(10, 0))
        Assert.Equal(0D, Classe_Tela_Calculo_Custo_Venda_Entrada.Desvio_Padrao_Percentual(New List(Of Decimal) From {7}))
    End Sub

End Class
