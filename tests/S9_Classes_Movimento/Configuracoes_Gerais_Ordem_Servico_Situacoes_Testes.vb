Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Configuracoes_Gerais_Ordem_Servico_Situacoes_Testes

    <Fact>
    Public Sub So_Uma_Situacao_Conclui_As_Ordens_De_Servico()
        Dim Situacoes As New Classe_Configuracoes_Gerais_Ordem_Servico_Situacoes
        Dim Concluida As New Configuracoes_Ordem_Servico_Situacoes With {.Ordem = 1, .Concluida = True}
        Dim Aberta As New Configuracoes_Ordem_Servico_Situacoes With {.Ordem = 2, .Concluida = False}
        Situacoes.Inicia_Lista_Nao_Editavel({Concluida, Aberta})

        Situacoes.Linha = Aberta
        Assert.False(Situacoes.Habilita_Concluido)
        Situacoes.Linha = Concluida
        Assert.True(Situacoes.Habilita_Concluido)
    End Sub

End Class
