Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Manutencao_Series_Testes

    <Fact>
    Public Sub Troca_Recusada_Sem_Serie_Sem_Nova_Serie_Ou_Com_Serie_Repetida()
        Dim Controlador As New Classe_Movimento_Manutencao_Series
        Assert.Equal("Selecione a série que será trocada.", Controlador.Trocar_Serie(Nothing, "ABC").Result.Mensagem_Erro)
        Assert.Equal("Informe a nova série.", Controlador.Trocar_Serie(New Prod_Serv_Serie With {.Ordem = 1, .Serie = "X"}, "  ").Result.Mensagem_Erro)
        Assert.Equal("Selecione a série.", Controlador.Atualizar_Disponibilidade(Nothing).Result.Mensagem_Erro)

        Assert.True(Classe_Movimento_Manutencao_Series.Serie_Repetida({"A1", " b2 "}, "B2"))
        Assert.False(Classe_Movimento_Manutencao_Series.Serie_Repetida({"A1", Nothing}, "A2"))
    End Sub

End Class
