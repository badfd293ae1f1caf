Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Cli_For_Faixa_Codigo_Testes

    <Fact>
    Public Sub Codigo_Fora_Da_Faixa_Do_Tipo_E_Recusado()
        Classe_Cli_For.Verificar_Faixa(1500, 1000, 1999)
        Classe_Cli_For.Verificar_Faixa(5, 0, 0)
        Classe_Cli_For.Verificar_Faixa(50000, 1000, 0)

        Assert.Equal("Código", Assert.Throws(Of Campo_Incorreto)(Sub() Classe_Cli_For.Verificar_Faixa(999, 1000, 1999)).Nome_Campo)
        Assert.Throws(Of Campo_Incorreto)(Sub() Classe_Cli_For.Verificar_Faixa(2000, 1000, 1999))
        Assert.Throws(Of Campo_Incorreto)(Sub() Classe_Cli_For.Verificar_Faixa(2000, 0, 1999))
    End Sub

    ''' <summary>The settings refuse a reversed range under the name the screen marks, writing nothing; a good range is written.</summary>
    <Fact>
    Public Sub Faixa_Invertida_E_Recusada_Nas_Configuracoes()
        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(Sub()
                                                                Dim Configuracao As New Classe_Cli_For_Configuracoes
                                                                Configuracao.REVENDEDOR_FAIXA_CODIGO_DE = 300
                                                                Configuracao.REVENDEDOR_FAIXA_CODIGO_ATE = 200
                                                                Assert.Equal("Faixa Revendedor", Assert.Throws(Of Campo_Incorreto)(Sub() Configuracao.Gravar()).Nome_Campo)
                                                            End Sub)
        Assert.DoesNotContain(Servidor.Comandos, Function(C) C.StartsWith("INSERT") OrElse C.StartsWith("UPDATE"))
        Servidor = Consultas_Traduzidas_Testes.Servidor(Sub()
                                                            Dim Configuracao As New Classe_Cli_For_Configuracoes
                                                            Configuracao.REVENDEDOR_FAIXA_CODIGO_DE = 200
                                                            Configuracao.REVENDEDOR_FAIXA_CODIGO_ATE = 300
                                                            Configuracao.Gravar()
                                                        End Sub)
        Assert.Contains(Servidor.Comandos, Function(C) C.StartsWith("INSERT [dbo].[Configuracoes_Filtros]"))
    End Sub

    <Fact>
    Public Sub Codigo_Que_Nenhum_Cadastro_Tem_Fica_No_Novo_Cliente_Sem_Mensagem()
        Consultas_Traduzidas_Testes.Servidor(Sub()
                                                 Dim Cliente As New Classe_Cli_For
                                                 Cliente.Nova_Linha()
                                                 Cliente.Linha.Codigo = "77"
                                                 Assert.False(Cliente.Acha1(77, True, False))
                                                 Assert.Equal("", Cliente.Mensagem_Erro_Busca)
                                             End Sub)
    End Sub

    ''' <summary>The register's code box: a code no customer has, typed over a loaded one, is a new customer under it.</summary>
    <Fact>
    Public Sub Codigo_Livre_Digitado_Sobre_O_Cliente_Carregado_Vira_Novo_Cliente()
        Dim Linhas As New Dictionary(Of String, IEnumerable) From {{"Cli_For", {New S9_Classe_Dados.Cli_For With {.Ordem = 77, .Codigo = "77", .Nome = "Cliente 77"}}}}
        Consultas_Traduzidas_Testes.Servidor(Sub()
                                                 Dim Cliente As New Classe_Cli_For
                                                 Assert.True(Cliente.Acha1_Codigo("77"))
                                                 Cliente.Linha.Codigo = "999"
                                                 Linhas.Clear() ' no customer has 999
                                                 Assert.False(Cliente.Acha1_Codigo("999"))
                                                 Assert.Equal({"0", "999"}, {CStr(Cliente.Linha.Ordem), Cliente.Linha.Codigo})
                                             End Sub, Linhas)
    End Sub

    ''' <summary>A customer opened from the search or the side list: the screen's Editar finds it by its key, handed on as an Object.</summary>
    <Fact>
    Public Sub Cliente_Aberto_Pela_Busca_E_Encontrado_Pela_Ordem_Dada_Como_Object()
        Dim Linhas As New Dictionary(Of String, IEnumerable) From {{"Cli_For", {New S9_Classe_Dados.Cli_For With {.Ordem = 9001, .Codigo = "9001", .Nome = "Cliente Teste"}}}}
        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(Sub()
                                                                Dim Cliente As New Classe_Cli_For
                                                                For Each Valor_Localizar As Object In {9001, 9001}
                                                                    Assert.True(Cliente.Acha1(Function(A) A.Ordem = CLng(Valor_Localizar)))
                                                                Next
                                                                Assert.Equal("Cliente Teste", Cliente.Linha.Nome)
                                                            End Sub, Linhas)
        ' The key is sent to the search as a parameter, not written into its SQL.
        Dim Buscas = Servidor.Comandos.Where(Function(C) C.Contains("TOP (1)")).ToList()
        Assert.NotEmpty(Buscas)
        Assert.All(Buscas, Sub(C) Assert.DoesNotContain("9001", C))
    End Sub

End Class
