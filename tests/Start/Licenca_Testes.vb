Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Licenca_Testes

    Private Shared Function Licenca_Preenchida() As Classe_Geral
        Dim Controlador As New Classe_Geral
        Controlador.Linha = New Geral With {.Ordem = 1, .Nome_Empresa = "Empresa", .Cod_Empresa = "001",
                                            .Numero_Serie_Completo = "ABC123DEF4561234", .Codigo_Liberacao = "XYZ",
                                            .Codigo_Liberacao_Fiscal = "XYZ", .Corporate = True, .Corporate_Plus = True,
                                            .Data_Validade_Corporate = Date.Today.AddDays(30)}
        Return Controlador
    End Function

    <Fact>
    Public Sub Numero_Serie_E_Codigo_De_Liberacao_Sao_Recusados()
        Dim Controlador = Licenca_Preenchida()
        Dim Serie = Assert.Throws(Of Tela_Informar_Serie_Incorreta_Exception)(Sub() Controlador.Gravar_Linha(False, False, True))
        Assert.Equal("Número de Série", Serie.Nome_Campo)
        Dim Codigo = Assert.Throws(Of Tela_Informar_Codigo_Liberacao_Incorreta_Exception)(Sub() Controlador.Gravar_Linha(True, True, False))
        Assert.Equal("Código de Liberação Fiscal", Codigo.Nome_Campo)
    End Sub

    <Fact>
    Public Sub Liberacao_Da_Filial_E_Recusada()
        Dim Controlador As New Classe_Liberacao_Por_Filial
        Assert.Throws(Of S9_Excecao.Excecoes.Gerais.Liberacao_InvalidaException)(
            Sub() Controlador.Validar_Consistencia(New Liberacao_Filial With {.Codigo_Filial = "1", .Liberacao = "ABCD1234", .Data_Validade = Date.Today.AddDays(30)}))
    End Sub

    <Fact>
    Public Sub Licenca_De_Modulo_Recusada_Antes_De_Substituir_A_Existente()
        Dim Controlador As New Classe_Licencas With {.Tipo = "SERVIDOR_BRIDGE", .Serie = "123456", .Digito_Verificador = "7"}
        Dim Erro = Assert.Throws(Of S9_Excecao.Excecoes.Validacao.Campo_Incorreto)(Sub() Controlador.Substituir_Licenca_Rede())
        Assert.Equal("Número de Série / Dígito Verificador", Erro.Nome_Campo)
    End Sub

    <Fact>
    Public Sub Edicao_Nao_Se_Liga_Sem_Licenca_Confirmada()
        Ambiente.Seguranca.Habilita_Corporate = True
        Ambiente.Seguranca.Habilita_Corporate_Plus = True
        Licenca_Preenchida().Aplicar_Edicao(False)
        Assert.False(Ambiente.Seguranca.Habilita_Corporate)
        Assert.False(Ambiente.Seguranca.Habilita_Corporate_Plus)
    End Sub

End Class
