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

    ''' <summary>Step 3, a password confirmed wrong and then typed again: the pair typed next is the one checked and saved.</summary>
    <Fact>
    Public Sub Configuracao_Expressa_Depois_Da_Senha_Recusada_Confere_E_Grava_A_Digitada_Em_Seguida()
        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Assistente As New Classe_Configuracao_Expressa With {.Habilitar_Emitir_Documentos_Fiscais = True, .Cod_Reg_Tributario = 1}
                ' Prosseguir: the screen copies the password boxes while the assistant's copies are blank.
                Dim Prosseguir = Sub(Senha As String, Confirmacao As String)
                                     If String.IsNullOrWhiteSpace(Assistente.Senha_Funcionario1) Then Assistente.Senha_Funcionario1 = Senha
                                     If String.IsNullOrWhiteSpace(Assistente.Senha_Novamente_Funcionario1) Then Assistente.Senha_Novamente_Funcionario1 = Confirmacao
                                     Assistente.Efetivar_Configuracao_Expressa()
                                 End Sub
                Prosseguir("", "")
                Prosseguir("", "")
                Assistente.Nome_Funcionario1 = "Ana"
                Assert.Equal("Confirmar Senha", Assert.Throws(Of S9_Excecao.Excecoes.Validacao.Campo_Incorreto)(Sub() Prosseguir("abc", "abd")).Nome_Campo)
                Prosseguir("abc", "abc")
                Assert.Equal(4, Assistente.Passo_Atual)
            End Sub)
        Assert.Equal("abc", JaltaRio_Funcoes.Extensoes_Criptografia_Shop8.Descriptografa_Texto2(CStr(Servidor.Inserida("Funcionarios")("Senha"))))
    End Sub

End Class
