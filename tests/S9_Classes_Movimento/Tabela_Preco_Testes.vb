Imports S9_Classes
Imports Xunit

Public Class Tabela_Preco_Testes

    Private Shared Function Item(Produto As Integer?, Preco As Decimal, Optional Promocional As Boolean = False) As Movimento_Item_Saida
        Dim Novo As New Movimento_Item_Saida
        Novo.Linha_Banco_Dados.Ordem_Prod_Serv = Produto
        Novo.Linha_Banco_Dados.Utilizou_Preco_Promocional = Promocional
        Novo.Quantidade = 2
        Novo.Preco_Unitario = Preco
        Return Novo
    End Function

    <Fact>
    Public Sub Nova_Tabela_Da_Os_Precos_Dela_Menos_Ao_Promocional_E_Ao_Produto_Sem_Preco()
        Dim Com_Preco = Item(1, 10D)
        Dim Promocional = Item(1, 8D, True)
        Dim Sem_Preco = Item(2, 5D)
        Classe_Movimento.Aplicar_Precos({Com_Preco, Promocional, Sem_Preco}, New Dictionary(Of Integer, Decimal) From {{1, 12.5D}}, 3)

        Assert.Equal(12.5D, Com_Preco.Preco_Unitario)
        Assert.Equal(25D, Com_Preco.Preco_Total_Sem_Desconto)
        Assert.Equal(3, Com_Preco.Linha_Banco_Dados.Ordem_Tabela_Preco)
        Assert.Equal(8D, Promocional.Preco_Unitario)
        Assert.Equal(5D, Sem_Preco.Preco_Unitario)
    End Sub

End Class
