Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Cli_For_Relatorio_Testes

    <Fact>
    Public Sub Periodo_Dos_Que_Compraram_Vai_Inteiro_E_Sem_Data_Final_Antes_Da_Inicial()
        Dim Controlador As New Classe_Cli_For_Relatorio With {.Data_Compraram_Inicial = New Date(2026, 3, 10)}
        Assert.Equal("Data Final Compra Cliente", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Controlador.Validar()).Nome_Campo)

        Controlador.Data_Compraram_Final = New Date(2026, 3, 1)
        Assert.Equal("Data Final Compra Cliente", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Controlador.Validar()).Nome_Campo)

        Controlador.Data_Compraram_Final = New Date(2026, 3, 31)
        Controlador.Validar()
    End Sub

    ''' <summary>The advanced page's registration period (read from the register's log of inclusions), branch, never-bought option and that option's branch narrow the registers read.</summary>
    <Fact>
    Public Sub Pagina_Avancada_Restringe_Pelo_Periodo_De_Cadastro_Filial_E_Sem_Compra_Nem_Venda()
        Dim Logs = {New Log_Geral With {.Ordem = 1, .Descricao = "Incluiu [Registro 5 - ANA] [Nível Importante]"}, New Log_Geral With {.Ordem = 2, .Descricao = "Incluiu [Registro 7] [Nível Importante]"}}
        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(Sub()
                                                                Dim Relatorio As New Classe_Cli_For_Relatorio With {.DataHoraCadastro_De = #12/1/2026#, .DataHoraCadastro_Ate = #12/22/2026#,
                                                                                                                     .Clientes_Que_Nao_Compraram_E_Ainda_Nao_Venderam = True}
                                                                Relatorio.Detalhe_Filial_Cliente.Desabilita_Buscas = True
                                                                Relatorio.Detalhe_Filial_Cliente.Valor_Salvar = 4
                                                                Relatorio.Detalhe_Filial_Filtro_Que_Nao_Compram.Desabilita_Buscas = True
                                                                Relatorio.Detalhe_Filial_Filtro_Que_Nao_Compram.Valor_Salvar = 6
                                                                Relatorio.Pesquisar_Cliente_Fornecedor_Relatorio_Normal(False, False, False)
                                                            End Sub, New Dictionary(Of String, IEnumerable) From {{"Log_Geral", Logs}})
        Dim Indice = Servidor.Comandos.FindLastIndex(Function(C) C.Contains("FROM [dbo].[Cli_For] AS [Extent1]"))
        Dim Logs_Lidos = Servidor.Valores(Servidor.Comandos.FindIndex(Function(C) C.Contains("FROM [dbo].[Log_Geral]")))
        Assert.Equal({"Clientes", "Inclusao", "01/12/2026", "23/12/2026"}, Logs_Lidos.Values.Select(Function(V) If(TypeOf V Is Date, CDate(V).ToString("dd/MM/yyyy"), CStr(V))))
        Assert.Contains("[Extent1].[Ordem_Filial] = @p__linq__1) AND ([Extent1].[Ordem] IN (5, 7))", Servidor.Comandos(Indice))
        Assert.Contains("FROM [dbo].[Movimento]", Servidor.Comandos(Indice))
        Assert.Equal({4, 6, False}, {Servidor.Valores(Indice)("@p__linq__1"), Servidor.Valores(Indice)("@p__linq__4"), Servidor.Valores(Indice)("@p__linq__5")})
    End Sub

End Class
