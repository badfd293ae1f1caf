Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Hub_Saida_Testes

    <Fact>
    Public Sub Numero_Da_OS_Importada_E_O_Numero_Inteiro_Ou_A_Chave()
        Assert.Equal(12, Classe_Movimento_Saida_Tela_Saida.Numero_OS(" 12 ", 5))
        Assert.Equal(5, Classe_Movimento_Saida_Tela_Saida.Numero_OS("A12", 5))
        Assert.Equal(7, Classe_Movimento_Saida_Tela_Saida.Numero_OS(Nothing, 7))
    End Sub

    <Fact>
    Public Sub Configuracoes_Da_Tela_Guardadas_Por_Filial_Ou_Comuns()
        Assert.Equal("3_2", Classe_Configuracoes.Chave_Tela("3", 2))
        Assert.Equal("3", Classe_Configuracoes.Chave_Tela("3", 0))
    End Sub

    <Fact>
    Public Sub Erro_Do_Trabalho_Da_Tela_Devolvido_Sem_Lancar()
        Dim Com_Erro = S9_Funcoes.Modulo_Excecao.Executar_Funcao_Assincrono(Sub() Throw New InvalidOperationException("falhou")).Result
        Assert.True(Com_Erro.Excecao_Capturada)
        Assert.Equal("falhou", Com_Erro.Excecao.Message)
        Dim Feito As Boolean
        Dim Sem_Erro = S9_Funcoes.Modulo_Excecao.Executar_Funcao_Assincrono(Sub() Feito = True).Result
        Assert.False(Sem_Erro.Excecao_Capturada)
        Assert.True(Feito)
    End Sub

End Class
