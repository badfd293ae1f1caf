Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Ordem_Servico_Lancamento_Testes

    <Fact>
    Public Sub Aba_Geral_Exige_Cliente_E_Produto_Cadastrado_Ou_Pelo_Nome()
        Dim OS As New Classe_Saida_Tela_Ordem_Servico_Lancamento
        Assert.Equal("Cliente", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() OS.Validar_Dados_Aba_Geral()).Nome_Campo)

        OS.Linha = New S9_Classe_Dados.Movimento With {.Ordem_Cli_For = 3}
        Assert.Equal("Produto", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() OS.Validar_Dados_Aba_Geral()).Nome_Campo)

        OS.Controlador_Movimento_Ordem_Servico.Linha = New S9_Classe_Dados.Movimento_Ordem_Servico With {.Nome_Prod_Serv = "Geladeira"}
        OS.Validar_Dados_Aba_Geral()
    End Sub

End Class
