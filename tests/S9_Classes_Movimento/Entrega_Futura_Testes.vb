Imports S9_Classes
Imports Xunit

Public Class Entrega_Futura_Testes

    <Fact>
    Public Sub Valor_Pendente_E_O_Total_Na_Proporcao_Do_Que_Falta_Entregar()
        Dim Parcial = Classe_Movimento_Prod_Serv_Visualizacao_VEF.Novo_Item(1, 10, Nothing, "1", "Cliente", "P1", "Produto", 3D, 1D, 100D)
        Assert.Equal(66.67D, Parcial.Valor_Pendente)
        Dim Entregue = Classe_Movimento_Prod_Serv_Visualizacao_VEF.Novo_Item(1, 10, Nothing, "1", "Cliente", "P1", "Produto", 3D, 4D, 100D)
        Assert.Equal(0D, Entregue.Valor_Pendente)
        Dim Sem_Quantidade = Classe_Movimento_Prod_Serv_Visualizacao_VEF.Novo_Item(1, 10, Nothing, "1", "Cliente", "P1", "Produto", 0D, 0D, 100D)
        Assert.Equal(0D, Sem_Quantidade.Valor_Pendente)
    End Sub

End Class
