Imports S9_Classes
Imports Xunit

Public Class Totais_Itens_Testes

    <Fact>
    Public Sub Frete_Despesas_E_Totais_Sem_Desconto_Somados_Dos_Itens_Nao_Excluidos()
        Dim Movimento As New Classe_Movimento_Saida_Tela_Saida
        Movimento.Linha = New S9_Classe_Dados.Movimento
        Dim Dados = {("P", 100D, 10D, 5D, 2D), ("V", 50D, 0D, 0D, 0D), ("P", 70D, 0D, 9D, 9D)}
        Dim Itens As New List(Of Movimento_Item)
        For Each D In Dados
            Dim Item As New Movimento_Item_Saida
            Item.Linha_Banco_Dados.Tipo = D.Item1
            Item.Quantidade = 1D
            Item.Preco_Unitario = D.Item2
            Item.Desconto_Percentual = D.Item3
            Item.Linha_Banco_Dados.Frete_Valor = D.Item4
            Item.Linha_Banco_Dados.Despesa_Acessoria = D.Item5
            Movimento.Controlador_Itens.Lista_Adiciona_Linha(Item)
            Itens.Add(Item)
        Next
        Itens(2).Linha_Banco_Dados.Linha_Excluida = True

        Dim Totais = Movimento.Totalizador_Exportacao
        Movimento.Calcula_Frete_Valor_Somado(Totais)
        Movimento.Calcula_Despesa_Acessoria_Somada(Totais)
        Movimento.Calcula_Preco_Total_Prod_Sem_Desc_Somado(Totais)
        Movimento.Calcula_Preco_Total_Serv_Sem_Desc_Somado(Totais)
        Movimento.Calcula_Desconto_Valor_Somado(Totais)

        Assert.Equal(5D, Totais.Frete_Valor_Somado)
        Assert.Equal(2D, Totais.Despesa_Acessoria)
        Assert.Equal(100D, Totais.Preco_Total_Prod_Sem_Desconto_Somado)
        Assert.Equal(50D, Totais.Preco_Total_Serv_Sem_Desconto_Somado)
        Assert.Equal(10D, Totais.Desconto_Valor_Somado)
        Assert.Equal(0D, Movimento.Linha.Frete_Valor_Somado)
    End Sub

End Class
