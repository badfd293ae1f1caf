Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

''' <summary>
''' The registers refuse a blank required field, before anything is written, under the name their screen marks; the
''' other refusals and the names kept go by what the screens read.
''' </summary>
Public Class Campos_Obrigatorios_Testes

    Private Shared Function Recusa(Gravar As Action) As String
        Return Assert.Throws(Of Campo_Obrigatorio_Branco)(Gravar).Nome_Campo
    End Function

    <Fact>
    Public Sub Cadastros_Recusam_O_Primeiro_Campo_Em_Branco_Antes_De_Gravar()
        Dim Recusados As New List(Of String)
        Dim Sql = Consultas_Traduzidas_Testes.Comandos(Sub()
                                                           Dim Cliente As New Classe_Cli_For
                                                           Cliente.Nova_Linha()
                                                           Cliente.Linha.Nome = "Ana"
                                                           Recusados.Add(Recusa(Sub() Cliente.Gravar_Linha()))
                                                           ' The settings' required fields: a person's CPF.
                                                           Cliente.Linha.Codigo = "10"
                                                           Cliente.Configuracao.OBRIGATORIO_CPF = True
                                                           Recusados.Add(Recusa(Sub() Cliente.Gravar_Linha()))

                                                           Dim Conta As New Classe_Plano_Contas2
                                                           Conta.Nova_Linha()
                                                           Conta.Linha.Codigo = "1"
                                                           Conta.Linha.Nome = "Vendas"
                                                           Recusados.Add(Recusa(Sub() Conta.Gravar_Linha()))

                                                           Dim Classe As New Classe_Classe_Imposto
                                                           Classe.Nova_Linha()
                                                           Classe.Linha.Codigo = "1"
                                                           Recusados.Add(Recusa(Sub() Classe.Gravar_Linha()))

                                                           Dim Tipos As New Classe_Configuracoes_Gerais_Ordem_Servico_Tipos
                                                           Tipos.Nova_Linha()
                                                           Recusados.Add(Recusa(Sub() Tipos.Gravar_Linha()))
                                                       End Sub)
        Assert.Equal({"Código", "CPF", "Plano de Contas Nível 1", "Nome", "Nome"}, Recusados)
        Assert.DoesNotContain(Sql, Function(C) C.StartsWith("INSERT") OrElse C.StartsWith("UPDATE"))
    End Sub

    <Fact>
    Public Sub Contato_Sem_Nome_E_Recusado_Pelo_Nome_Sem_Gravar()
        Dim Sql = Consultas_Traduzidas_Testes.Comandos(Sub()
                                                           Dim Contatos As New Classe_Cli_For_Contatos
                                                           Contatos.Nova_Linha(7)
                                                           Contatos.Linha.Email = "ana@exemplo.com.br"
                                                           Assert.Equal("Nome", Recusa(Sub() Contatos.Gravar_Linha()))
                                                       End Sub)
        Assert.DoesNotContain(Sql, Function(C) C.StartsWith("INSERT"))
    End Sub

    <Fact>
    Public Sub Recusas_E_Nomes_Gravados_Vao_Pelo_Que_A_Tela_Le()
        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(Sub()
                                                                Dim Meta As New Classe_Meta_Vendas With {.Linha = New Meta_Venda With {.Descricao = "Janeiro", .Ordem_Filial = 3}}
                                                                Assert.Equal("Data Inicial", Recusa(Sub() Meta.Gravar_Linha()))
                                                                Meta.Periodo_Inicio = #1/31/2026#
                                                                Meta.Periodo_Fim = #1/1/2026#
                                                                Assert.Equal("Data Errada", Assert.Throws(Of Campo_Incorreto)(Sub() Meta.Gravar_Linha()).Nome_Campo)

                                                                Dim Recibo As New Classe_Financeiro_Recibos_Varias_Contas With {.Data_Recebimento_Inicial = Nothing}
                                                                Recibo.Detalhe_Cliente.Desabilita_Buscas = True
                                                                Recibo.Detalhe_Cliente.Valor_Salvar = 5
                                                                Assert.Equal("Data Recebimento Inicial", Recusa(Sub() Recibo.Gerar_Recibo()))

                                                                ' The folders maintenance reads a reserved name as it reads a blank one.
                                                                Dim Pastas As New Classe_Funcionarios_Pastas_Mensagens With {.Campo_Nome = "Nome"}
                                                                Pastas.Linha = New Funcionarios_Pastas_Mensagens With {.Nome = "Lixeira"}
                                                                Assert.Equal("Nome", Recusa(Sub() Pastas.Gravar_Linha()))

                                                                Dim Tipos As New Classe_Configuracoes_Gerais_Ordem_Servico_Tipos
                                                                Tipos.Nova_Linha()
                                                                Tipos.Linha.Nome_Tipo = "Garantia"
                                                                Tipos.Gravar_Linha()
                                                            End Sub)
        Assert.Equal("Garantia", Servidor.Valores.Single(Function(V) V.ContainsKey("Nome_Tipo"))("Nome_Tipo"))
    End Sub

End Class
