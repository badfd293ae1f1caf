Imports S9_Funcoes.Seguranca
Imports Xunit
Imports Funcao = S9_Funcoes.Seguranca.Classe_Segurancas.Tipo_Funcao

Public Class Seguranca_Testes

    <Fact>
    Public Sub Direitos_Da_Entrada_Decidem_Cada_Acao()
        Dim So_Alterar As New Direitos_Seguranca With {.Alterar = True}

        Assert.True(Direitos_Seguranca.Permite(Nothing, Funcao.Excluir))   ' a screen without entry is not restricted
        Assert.True(Direitos_Seguranca.Permite(So_Alterar, Funcao.Editar))
        Assert.False(Direitos_Seguranca.Permite(So_Alterar, Funcao.Gravacao_Insercao))
        Assert.False(Direitos_Seguranca.Permite(So_Alterar, Funcao.DELETE))
        Assert.True(Direitos_Seguranca.Permite(So_Alterar, Funcao.Acessar))
        Assert.False(Direitos_Seguranca.Permite(New Direitos_Seguranca, Funcao.Visualizar))
        Assert.Equal(Funcao.Incluir, Direitos_Seguranca.Acao_Da_Funcao(CType(1, Funcao)))   ' callers pass 1 for a new record
        Assert.Equal("O funcionário 'ANA' não tem permissão para apagar em Cli For.",
                     Classe_Segurancas.Texto_Recusa("Cli_For", Funcao.Apagar_Registro, "ANA"))
    End Sub

    ''' <summary>A password stored by another computer (the program's key, not this computer's) is read here.</summary>
    <Fact>
    Public Sub Senha_Guardada_Em_Outro_Computador_Confere()
        Dim Guardada_Em_Outro = "ABEiM0RVZneImaq7zN3u/w/jbNIPaoYjvFzmpnuBI6E="
        Assert.True(Classe_Segurancas.Senha_Confere(Guardada_Em_Outro, "senha123"))
        Assert.False(Classe_Segurancas.Senha_Confere(Guardada_Em_Outro, "senha124"))
        Assert.Equal("senha123", JaltaRio_Funcoes.Extensoes_Criptografia_Shop8.Descriptografa_Texto2(Guardada_Em_Outro))
    End Sub

End Class
