Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Cobranca_Manutencao_Testes

    <Fact>
    Public Sub Resumo_Conta_Cada_Conta_Uma_Vez_Com_Seus_Clientes_Total_E_Vencimento_Mais_Antigo()
        Dim Cobranca As New Classe_Cobranca_Manutencao
        Dim Passo = Function(Conta As Integer, Cliente As Integer, Valor As Decimal, Vencimento As Date) New View_Financeiro_Cobranca_Passos With {
            .Ordem_Conta_Pagar = Conta, .Ordem_Filial_Conta_Pagar = 1, .Tipo_Conta_Pagar = "1", .Ordem_Cli_For = Cliente, .Valor_Base = Valor, .Data_Vencimento = Vencimento}
        ' The account 10 is in its second step: it counts once.
        Cobranca.Gera_Resumo_Contas_Selecionadas({Passo(10, 7, 100D, #3/10/2026#), Passo(10, 7, 100D, #3/10/2026#), Passo(11, 7, 50D, #2/1/2026#), Passo(12, 8, 25.5D, #4/5/2026#)}).Wait()

        Assert.Equal(3, Cobranca.Resumo.Quantidade)
        Assert.Equal(2, Cobranca.Resumo.Clientes)
        Assert.Equal(175.5D, Cobranca.Resumo.Valor_Total)
        Assert.Equal(New Date?(#2/1/2026#), Cobranca.Resumo.Vencimento_Mais_Antigo)
    End Sub

    ''' <summary>
    ''' "Atualizar Passos" of the receivables' collection tab answered "Sim": the steps the tab read of the account are deleted
    ''' and the search of the accounts in collection puts it back on the first step of its group; with no step read there
    ''' is nothing to start again.
    ''' </summary>
    <Fact>
    Public Sub Atualizar_Passos_Da_Conta_Recomeca_A_Cobranca_Pelo_Primeiro_Passo()
        Dim Linhas As New Dictionary(Of String, IEnumerable) From {
            {"View_Financeiro_Cobranca_Passos", {New View_Financeiro_Cobranca_Passos With {.Ordem = 1, .Ordem_Conta = 10, .Ordem_Grupo_Item = 5, .Concluido = True},
                                                 New View_Financeiro_Cobranca_Passos With {.Ordem = 2, .Ordem_Conta = 10, .Ordem_Grupo_Item = 6}}},
            {"Financeiro_Contas", {New Financeiro_Contas With {.Ordem = 10, .Ordem_Filial = 3, .Tipo = "1", .Data_Vencimento = Date.Today.AddDays(-20)}}},
            {"Grupos_Passos_Cobranca", {New Grupos_Passos_Cobranca With {.Ordem = 1, .Ordem_Filial = 3, .Tipo = "1"}}},
            {"Grupos_Passos_Cobranca_Itens", {New Grupos_Passos_Cobranca_Itens With {.Ordem = 5, .Ordem_Grupo = 1, .Sequencia = 1, .Dias_Atraso = 5}}}}
        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Cobranca As New Classe_Cobranca_Manutencao
                Cobranca.Ler_Itens_Passos_Cobranca_Conta(10, 3, "1").Wait()
                Cobranca.Gera_Resumo_Contas_Selecionadas(Cobranca.Lista_Passos_Conta).Wait()
                Cobranca.Reinicia_Passos_Selecionados()
                Cobranca.Pesquisar_Contas_Em_Cobranca().Wait()
            End Sub, Linhas)
        Assert.Equal(2, Servidor.Comandos.FindAll(Function(C) C.StartsWith("DELETE [dbo].[View_Financeiro_Cobranca_Passos]")).Count)
        Dim Novo = Servidor.Inserida("View_Financeiro_Cobranca_Passos")
        Assert.Equal(New Object() {10, 5, False, Date.Today.AddDays(-15)}, {Novo("Ordem_Conta"), Novo("Ordem_Grupo_Item"), Novo("Concluido"), Novo("Data_Prevista")})

        Dim Sem_Passos As New Classe_Cobranca_Manutencao
        Sem_Passos.Gera_Resumo_Contas_Selecionadas(Sem_Passos.Lista_Passos_Conta).Wait()
        Assert.Equal("Contas", Assert.Throws(Of S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco)(Sub() Sem_Passos.Reinicia_Passos_Selecionados()).Nome_Campo)
    End Sub

    ''' <summary>
    ''' The grouped collection search with a note number typed (where the screen binds it) reads only the steps of the accounts
    ''' made by the settlement of a movement with a note of that number.
    ''' </summary>
    <Fact>
    Public Sub Cobranca_Agrupada_Filtra_Pelo_Numero_Da_Nota()
        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Busca As New Classe_Financeiro_Cobranca_Busca_Agrupada_v2
                Campos_Ligados_Testes.Escrever(Busca, Campos_Ligados_Testes.Caminho("Tela_Busca_Cobranca_Agrupado", "Nota", "Text"), "4567")
                Busca.Buscar_Informacoes().Wait()
            End Sub)
        Dim Consulta = Servidor.Comandos.FindIndex(Function(C) C.Contains("FROM [dbo].[View_Financeiro_Cobranca_Passos]"))
        Assert.Contains("[dbo].[Movimento_Documentos_Fiscais]", Servidor.Comandos(Consulta))
        Assert.Contains("[dbo].[Financeiro_Formas_Recebimento_Pagamento_v2]", Servidor.Comandos(Consulta))
        Assert.Contains("4567", Servidor.Valores(Consulta).Values)
    End Sub

    ''' <summary>
    ''' The pending collection search's three views (pending, protests not received, protests to withdraw) each list the two
    ''' accounts found, with their step, days late, value received and days since, and value updated with the branch's
    ''' interest and fine; the grid's columns shown name members of the row, writable where bound two ways.
    ''' </summary>
    <Fact>
    Public Sub Pendencias_Listam_Passo_Atraso_E_Valores_Das_Contas_Nas_Tres_Visoes()
        For Each Coluna In XElement.Parse(Campos_Ligados_Testes.Fonte("Tela_Busca_Cobranca_Pendencias.xaml")).Descendants().
                Where(Function(E) E.Attribute("Binding") IsNot Nothing AndAlso CStr(E.Attribute("Visibility")) <> "Hidden").Select(Function(E) CStr(E.Attribute("Binding")))
            Dim Membro = GetType(View_Financeiro_Cobranca_Passos).GetProperty(Campos_Ligados_Testes.Caminho_Da_Ligacao(Coluna))
            Assert.True(Membro IsNot Nothing AndAlso (Membro.CanWrite OrElse Not Coluna.Contains("Mode=TwoWay")), Coluna)
        Next
        Dim Hoje = Date.Today
        Dim Passos = {New View_Financeiro_Cobranca_Passos With {.Ordem = 1, .Ordem_Conta = 10, .Valor_Base = 100D, .Data_Vencimento = Hoje.AddDays(-10), .Passo_Passos_Cobranca = "Ligação"},
                      New View_Financeiro_Cobranca_Passos With {.Ordem = 2, .Ordem_Conta = 11, .Valor_Base = 50D, .Data_Vencimento = Hoje.AddDays(-30), .Passo_Passos_Cobranca = "Protesto"}}
        Dim Contas = {New Financeiro_Contas With {.Ordem = 10}, New Financeiro_Contas With {.Ordem = 11, .Valor_Pago = 55D, .Data_Pagamento = Hoje.AddDays(-4)}}
        For Each Visao In {Classe_Financeiro_Cobranca_Manutencao_Filtro.Enum_Tipo_Busca_Cobranca.Pendencia_Pago, Classe_Financeiro_Cobranca_Manutencao_Filtro.Enum_Tipo_Busca_Cobranca.Incluir_Protesto,
                           Classe_Financeiro_Cobranca_Manutencao_Filtro.Enum_Tipo_Busca_Cobranca.Retirar_Protesto}
            Dim Cobranca As Classe_Cobranca_Manutencao = Nothing
            Consultas_Traduzidas_Testes.Servidor(
                Sub()
                    With CType(S9_Ambiente.Ambiente.Filial_Atual.Instancia, Filiais)
                        .Financeiro_Juros = 0.1D
                        .Financeiro_Multa = 2D
                    End With
                    Cobranca = New Classe_Cobranca_Manutencao
                    Cobranca.Configurar_Filtro_Padrao(Visao)
                    Cobranca.Pesquisar().Wait()
                End Sub, New Dictionary(Of String, IEnumerable) From {{"View_Financeiro_Cobranca_Passos", Passos}, {"Financeiro_Contas", Contas}})
            Dim Linhas = Cobranca.Lista_Resultados
            Assert.Equal({"Ligação", "Protesto"}, Linhas.Select(Function(L) L.Nome_Passo_Cobranca))
            Assert.Equal({10, 30}, Linhas.Select(Function(L) L.Dias_Atraso))
            Assert.Equal({103D, 52.5D}, Linhas.Select(Function(L) L.Valor_Atualizado))
            Assert.Equal({0D, 55D}, Linhas.Select(Function(L) L.Valor_Recebido))
            Assert.Equal({0, 4}, Linhas.Select(Function(L) L.Dias_Recebido))
        Next
    End Sub

End Class
