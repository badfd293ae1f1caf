Imports S9_Ambiente.Enumerador
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Conta_Caderno_Testes

    <Fact>
    Public Sub Lancamento_Grava_A_Compra_Do_Cliente_E_O_Saldo_E_O_Que_Fica_Em_Aberto()
        Dim Compra As New View_Financeiro_Contas_Busca_Conta_Caderno With {.Data_Emissao = New Date(2026, 6, 1), .Valor_Base = 80D, .Qtde_Base = 2D}
        Classe_Financeiro_Conta_Caderno_v2.Preencher_Linha(Compra, 1, 7, 3, 0, 12, "345", 9, 4, 5, "1234", Nothing)
        Assert.Equal({1, 7, 3, 12, 9, 4, 5}, {Compra.Ordem_Filial, Compra.Ordem_Cli_For, Compra.Ordem_Vendedor1, Compra.Ordem_Movimento, Compra.Ordem_Prod_Serv, Compra.Ordem_Cor, Compra.Ordem_Tamanho})
        Assert.Equal("345", Compra.Codigo_Sequencia)
        Assert.Equal("S", Compra.Tipo_Operacao)

        Dim Paga As New View_Financeiro_Contas_Busca_Conta_Caderno With {.Tipo_Operacao = "S", .Valor_Base = 50D, .Valor_Pago = 30D}
        Dim Devolucao As New View_Financeiro_Contas_Busca_Conta_Caderno With {.Data_Emissao = Date.Today, .Valor_Base = 15D}
        Classe_Financeiro_Conta_Caderno_v2.Preencher_Linha(Devolucao, 1, 7, 0, 0, 0, Nothing, 0, 0, 0, Nothing, Tipo_Operacao.Entrada)
        Assert.Equal(80D + 20D - 15D, Classe_Financeiro_Conta_Caderno_v2.Saldo({Compra, Paga, Devolucao}))
    End Sub

    <Fact>
    Public Sub Lancamento_Sem_Cliente_Ou_Com_Valor_Abaixo_Do_Pago_Nao_E_Gravado()
        Dim Linha As New View_Financeiro_Contas_Busca_Conta_Caderno With {.Data_Emissao = Date.Today, .Valor_Base = 10D, .Valor_Pago = 20D}
        Assert.Equal("Cliente", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Classe_Financeiro_Conta_Caderno_v2.Preencher_Linha(Linha, 1, 0, 0, 0, 0, Nothing, 0, 0, 0, Nothing, Nothing)).Nome_Campo)
        Assert.Equal("Valor Base", Assert.Throws(Of Campo_Incorreto)(Sub() Classe_Financeiro_Conta_Caderno_v2.Preencher_Linha(Linha, 1, 7, 0, 0, 0, Nothing, 0, 0, 0, Nothing, Nothing)).Nome_Campo)
        Linha.Valor_Pago = 0D
        Assert.Equal("Qtde.", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Classe_Financeiro_Conta_Caderno_v2.Preencher_Linha(Linha, 1, 7, 0, 0, 0, Nothing, 9, 0, 0, "1234", Nothing)).Nome_Campo)
    End Sub

    ''' <summary>The sale typed in the entry (its number, 1) is looked up among the exit movements of the entry's branch (3).</summary>
    <Fact>
    Public Sub Venda_Digitada_E_Procurada_Na_Filial_Do_Lancamento()
        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Controlador As New Classe_Financeiro_Conta_Caderno_v2()
                Controlador.Nova_Linha()
                Controlador.Detalhe_Movimento.Valor_Chave = "1"
            End Sub)
        Dim Busca = Servidor.Comandos.FindLastIndex(Function(C) C.Contains("FROM [dbo].[Movimento]"))
        Dim Filial = Text.RegularExpressions.Regex.Match(Servidor.Comandos(Busca), "\[Ordem_Filial\] = (@p__linq__\d+)").Groups(1).Value
        Assert.Equal(3, Servidor.Valores(Busca)(Filial))
    End Sub

    <Fact>
    Public Sub Lancamento_Lido_Da_Busca_E_Regravado_Sobre_Si_E_O_Recibo_E_Do_Seu_Cliente_E_Valor()
        Dim Controlador As New Classe_Financeiro_Conta_Caderno_v2()
        Controlador.Linha = New View_Financeiro_Contas_Busca_Conta_Caderno With {.Ordem = 5, .Ordem_Cli_For = 7, .Descricao = "Pão", .Data_Emissao = New Date(2026, 6, 1), .Valor_Base = 12.5D}
        Assert.False(Controlador.Linha_Nova)

        Dim Recibo = Controlador.Controlador_Recibo
        Assert.Equal(7, Recibo.Linha.Ordem_Cli_For)
        Assert.Equal(12.5D, Recibo.Linha.Valor)
        Assert.Equal("Pão - R$ 12,50", Recibo.Linha.Linha_Obs_1)

        Controlador.Linha = New View_Financeiro_Contas_Busca_Conta_Caderno
        Assert.True(Controlador.Linha_Nova)
    End Sub

    ''' <summary>
    ''' The entries found show their customers (the list's customer column); one picked after Novo is written over itself
    ''' alone, not with the new blank entry.
    ''' </summary>
    <Fact>
    Public Sub Lancamento_Escolhido_Na_Busca_Mostra_O_Cliente_E_E_Gravado_Sem_O_Novo()
        Dim Controlador As Classe_Financeiro_Conta_Caderno_v2 = Nothing
        Dim Linhas As New Dictionary(Of String, IEnumerable) From {
            {"View_Financeiro_Contas_Busca_Conta_Caderno", {New View_Financeiro_Contas_Busca_Conta_Caderno With {.Ordem = 2, .Ordem_Filial = 3, .Ordem_Cli_For = 7, .Data_Emissao = New Date(2026, 6, 1), .Valor_Base = 30D}}},
            {"Cli_For", {New Cli_For With {.Ordem = 7, .Codigo = "1001", .Nome = "Cliente Um"}}}}
        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(Sub()
                                                                Controlador = New Classe_Financeiro_Conta_Caderno_v2()
                                                                Controlador.Nova_Linha()
                                                                Controlador.Pesquisar()
                                                                Controlador.Linha = Controlador.Lista(0)
                                                                Controlador.Linha.Valor_Base = 45D
                                                                Controlador.Gravar_Linha()
                                                            End Sub, Linhas)
        Assert.Equal({"1001", "Cliente Um"}, {Controlador.Linha.Codigo_Cliente, Controlador.Linha.Nome_Cliente})
        Assert.DoesNotContain(Servidor.Comandos, Function(C) C.StartsWith("INSERT"))
        Assert.Contains(Servidor.Comandos, Function(C) C.StartsWith("UPDATE [dbo].[View_Financeiro_Contas_Busca_Conta_Caderno]"))
    End Sub

    <Fact>
    Public Sub Busca_Do_Lancamento_Traz_Os_Do_Cliente_Escolhido_Os_Mais_Recentes_Primeiro()
        Dim Filtro As New Classe_Financeiro_Conta_Caderno_Filtro_v2 With {.Ordenar_Data_Decrescente = True}
        Filtro.Detalhe_Cli_For.Desabilita_Buscas = True
        Filtro.Detalhe_Cli_For.Valor_Salvar = 7
        Dim Lancamentos = {New View_Financeiro_Contas_Busca_Conta_Caderno With {.Ordem = 1, .Ordem_Filial = 1, .Ordem_Cli_For = 7, .Data_Emissao = New Date(2026, 5, 1)},
                           New View_Financeiro_Contas_Busca_Conta_Caderno With {.Ordem = 2, .Ordem_Filial = 2, .Ordem_Cli_For = 7, .Data_Emissao = New Date(2026, 6, 1)},
                           New View_Financeiro_Contas_Busca_Conta_Caderno With {.Ordem = 3, .Ordem_Filial = 1, .Ordem_Cli_For = 8, .Data_Emissao = New Date(2026, 7, 1)}}
        Assert.Equal({2, 1}, Filtro.Filtrar(Lancamentos.AsQueryable()).Select(Function(L) L.Ordem).ToArray())
    End Sub

End Class
