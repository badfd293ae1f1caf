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

    ''' <summary>A detail name left blank is refused under the name the settings screen marks (Detalhe 3).</summary>
    <Fact>
    Public Sub Nome_De_Detalhe_Em_Branco_E_Recusado_Pelo_Seu_Nome()
        Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Configuracoes As New Classe_Configuracoes_Gerais_Ordem_Servico
                Configuracoes.NOME_DETALHE3 = " "
                Assert.Equal("Detalhe 3", Assert.Throws(Of S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco)(Sub() Configuracoes.Gravar_Linha()).Nome_Campo)
            End Sub)
    End Sub

End Class
