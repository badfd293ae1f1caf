Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Sistema_Escritorio_Layout_Impressao_Testes

    <Fact>
    Public Sub Margem_Recusada_Em_Valida_Continuar_Volta_Ao_Valor_Anterior()
        Dim Controlador As New Classe_Layout_Impressao
        Controlador.Linha = New Layout_Impressao With {.Margem_Superior = 5}
        Dim Avisadas As New List(Of String)
        AddHandler Controlador.Campo_Linha_PropertyChanged, Sub(s, e) Avisadas.Add(e.PropertyName)
        AddHandler Controlador.Valida_Continuar,
            Sub(Tipo As Classe_Layout_Impressao.Tipo_Margem, Anterior As Integer, Novo As Integer, ByRef Cancelar As Boolean)
                Assert.Equal(Classe_Layout_Impressao.Tipo_Margem.Margem_Superior, Tipo)
                Cancelar = Novo > 20
            End Sub

        Controlador.Linha.Margem_Superior = 30
        Assert.Equal(5D, Controlador.Linha.Margem_Superior)
        Assert.Empty(Avisadas)

        Controlador.Linha.Margem_Superior = 10
        Assert.Equal(10D, Controlador.Linha.Margem_Superior)
        Assert.Equal({"Margem_Superior"}, Avisadas)
    End Sub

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
