Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Sistema_Escritorio_Layout_Impressao_Testes

    <Fact>
    Public Sub Configuracao_Expressa_Anda_Pelos_Passos_E_Exige_Regime_E_Senha_Confirmada()
        Dim Assistente As New Classe_Configuracao_Expressa
        Assert.False(Assistente.Podev_Voltar)
        Assistente.Efetivar_Configuracao_Expressa()
        Assert.Equal(2, Assistente.Passo_Atual)

        Assistente.Habilitar_Emitir_Documentos_Fiscais = True
        Assistente.Cod_Reg_Tributario = 0
        Assert.Equal("Regime Tributário", Assert.Throws(Of S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco)(Sub() Assistente.Efetivar_Configuracao_Expressa()).Nome_Campo)
        Assert.Equal(2, Assistente.Passo_Atual)
        Assistente.Voltar_Passo()
        Assert.Equal(1, Assistente.Passo_Atual)

        Assert.Equal("Nome do Funcionário 1", Assert.Throws(Of S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco)(Sub() Classe_Configuracao_Expressa.Valida_Funcionario(" ", "a", "a")).Nome_Campo)
        Assert.Equal("Nova Senha", Assert.Throws(Of S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco)(Sub() Classe_Configuracao_Expressa.Valida_Funcionario("Ana", "", "")).Nome_Campo)
        Assert.Throws(Of S9_Excecao.Excecoes.Validacao.Campo_Incorreto)(Sub() Classe_Configuracao_Expressa.Valida_Funcionario("Ana", "abc", "abd"))
        Classe_Configuracao_Expressa.Valida_Funcionario("Ana", "abc", "abc")
    End Sub

End Class
