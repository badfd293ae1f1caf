Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados
Imports Xunit

Public Class Configuracoes_Gerais_Testes

    <Fact>
    Public Sub Opcoes_Lidas_E_Gravadas_Como_Campos_E_Versao_Ou_Tabela_Marcadas_Em_Branco_Recusadas_Sem_Gravar()
        Dim Guardadas As IEnumerable = {New Configuracoes_Filtros With {.Ordem = 101, .Tela = "CONFIGURACOES_GERAIS", .Campo = "VERSAO_MINIMA", .Valor = "1"},
                                        New Configuracoes_Filtros With {.Ordem = 102, .Tela = "CONFIGURACOES_GERAIS", .Campo = "TABELA_PRECO_MAXIMO", .Valor = "1"}}
        Dim Configuracoes As Classe_Configuracoes_Gerais = Nothing
        Dim Recusas = Consultas_Traduzidas_Testes.Servidor(Sub()
                                                               Configuracoes = New Classe_Configuracoes_Gerais
                                                               Assert.Equal("Versão", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Configuracoes.Gravar()).Nome_Campo)
                                                               Configuracoes.VERSAO = "9.2"
                                                               Assert.Equal("Tabela de Preços", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Configuracoes.Gravar()).Nome_Campo)
                                                           End Sub, New Dictionary(Of String, IEnumerable) From {{"Configuracoes_Filtros", Guardadas}})
        Assert.DoesNotContain(Recusas.Comandos, Function(C) C.StartsWith("INSERT") OrElse C.StartsWith("UPDATE"))

        Dim Gravacao = Consultas_Traduzidas_Testes.Servidor(Sub()
                                                                Configuracoes.ORDEM_TABELA_PRECO_MAXIMO = 2
                                                                Configuracoes.MOSTRAR_SENHA = True
                                                                Configuracoes.Gravar()
                                                            End Sub)
        Dim Gravado = Function(Campo As String) Gravacao.Valores.Single(Function(V) V.ContainsKey("Campo") AndAlso CStr(V("Campo")) = Campo)("Valor")
        Assert.Equal({"9.2", "2", "1"}, {Gravado("VERSAO"), Gravado("ORDEM_TABELA_PRECO_MAXIMO"), Gravado("MOSTRAR_SENHA")})
    End Sub

End Class
