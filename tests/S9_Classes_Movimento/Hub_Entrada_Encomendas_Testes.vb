Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Hub_Entrada_Encomendas_Testes

    <Fact>
    Public Sub Encomenda_Exige_Filial_Cliente_Produto_Quantidade_E_Data()
        Dim Encomenda As New Encomendas With {.Ordem_Filial = 1, .Ordem_Cli_For = 2, .Ordem_Prod_Serv = 3, .Quantidade = 1, .Data = Date.Today}
        Classe_Movimento_Encomendas.Validar(Encomenda)
        Encomenda.Quantidade = 0
        Assert.Equal("Qtde.", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Classe_Movimento_Encomendas.Validar(Encomenda)).Nome_Campo)
        Encomenda.Ordem_Cli_For = 0
        Assert.Equal("Cliente", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Classe_Movimento_Encomendas.Validar(Encomenda)).Nome_Campo)
    End Sub

    ''' <summary>Buscar a second time on the orders screen reads the orders stored since (order 3), not the first result again.</summary>
    <Fact>
    Public Sub Cada_Busca_Le_As_Encomendas_Gravadas()
        Dim Gravadas As New List(Of Encomendas) From {New Encomendas With {.Ordem = 1, .Sequencia = 1}}
        Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Controlador As New Classe_Movimento_Encomendas
                Controlador.Executa_Pesquisa()
                Gravadas.Add(New Encomendas With {.Ordem = 3, .Sequencia = 3})
                Controlador.Executa_Pesquisa()
                Assert.Equal({1, 3}, Controlador.Lista.Cast(Of View_Encomendas)().Select(Function(E) E.Sequencia).OrderBy(Function(S) S).ToArray())
            End Sub, New Dictionary(Of String, IEnumerable) From {{"Encomendas", Gravadas}})
    End Sub

    ''' <summary>
    ''' The product code typed in the orders' search (P2, its box's binding then its LostFocus) filters the search by P2's key,
    ''' shows P2's name there, and leaves the order on the screen (of P1) as it was.
    ''' </summary>
    <Fact>
    Public Sub Produto_Digitado_Na_Busca_Filtra_A_Busca_E_Nao_A_Encomenda()
        Const Painel = "Uc_Busca_Encomenda"
        Dim Controlador As Classe_Movimento_Encomendas = Nothing
        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Controlador = New Classe_Movimento_Encomendas
                Controlador.Linha.Ordem_Prod_Serv = 5
                Campos_Ligados_Testes.Escrever(Controlador, Campos_Ligados_Testes.Caminho(Painel, "TextBox_Produto_Codigo", "Text"), "P2")
                Controlador.Consulta_Produto_Busca("P2")
                Controlador.Executa_Pesquisa()
            End Sub, New Dictionary(Of String, IEnumerable) From {{"Prod_Serv", {New Prod_Serv With {.Ordem = 6, .Codigo = "P2", .Nome = "Produto Dois", .Tipo = "P"}}}})
        Dim Busca = Servidor.Comandos.FindLastIndex(Function(C) C.Contains("FROM [dbo].[Encomendas]"))
        Assert.Contains(6, Servidor.Valores(Busca).Values)
        Assert.Equal("Produto Dois", Campos_Ligados_Testes.Ler(Controlador, Campos_Ligados_Testes.Caminho(Painel, "TextBox_Produto_Nome", "Text")))
        Assert.Equal(5, Controlador.Linha.Ordem_Prod_Serv)
    End Sub

    ''' <summary>The notice way picked in the order's list by the name it shows (SMS) is the one the order writes.</summary>
    <Fact>
    Public Sub Forma_De_Aviso_Escolhida_E_Gravada_Na_Encomenda()
        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Controlador As New Classe_Movimento_Encomendas
                Campos_Ligados_Testes.Escolher(Controlador, Controlador.Tipo_Aviso, "Tela_Movimento_Encomenda", "ComboBox_Forma_Aviso", "SMS")
                Controlador.Detalhe_Cli_For.Valor_Salvar = 1
                Controlador.Linha.Ordem_Prod_Serv = 5
                Controlador.Quantidade = 1
                Controlador.Gravar_Encomenda()
            End Sub, New Dictionary(Of String, IEnumerable) From {{"Filiais", {New Filiais With {.Ordem = 3}}}, {"Cli_For", {New Cli_For With {.Ordem = 1, .Codigo = "C1"}}}})
        Assert.Equal("SMS", CStr(Servidor.Inserida("Encomendas")("Tipo_Aviso")))
    End Sub

    <Fact>
    Public Sub Pedidos_De_Compra_Um_Por_Fornecedor_E_Sem_Fornecedor_Ou_Coberta_Pelo_Estoque_Fica_De_Fora()
        ' Orders 5 and 6: the stock run reserved them 3 of 3 and 1 of 4; only what the stock does not cover is bought.
        Dim Encomendas = {New Encomendas With {.Ordem = 1, .Ordem_Fornecedor = 7}, New Encomendas With {.Ordem = 2, .Ordem_Fornecedor = 0},
                          New Encomendas With {.Ordem = 3, .Ordem_Fornecedor = 7}, New Encomendas With {.Ordem = 4, .Ordem_Fornecedor = 9},
                          New Encomendas With {.Ordem = 5, .Ordem_Fornecedor = 7, .Quantidade = 3, .Reservado = True, .Quantidade_Disponivel = 3},
                          New Encomendas With {.Ordem = 6, .Ordem_Fornecedor = 7, .Quantidade = 4, .Reservado = True, .Quantidade_Disponivel = 1}}
        Dim Grupos = Classe_Movimento_Encomendas_Pedido_Compra.Agrupar_Por_Fornecedor(Encomendas)
        Assert.Equal(2, Grupos.Count)
        Assert.Equal({1, 3, 6}, Grupos.First(Function(G) G.Key = 7).Select(Function(E) E.Ordem).ToArray())
        ' Nor are the orders the stock covers listed to be bought.
        Dim Consulta = Consultas_Traduzidas_Testes.Comandos(Sub() Call New Classe_Movimento_Encomendas_Pedido_Compra().Consulta_Encomendas()).
            Single(Function(C) C.Contains("FROM [dbo].[Encomendas]"))
        Assert.Contains("[Quantidade_Disponivel] >= [Extent1].[Quantidade]", Consulta)
    End Sub

    <Fact>
    Public Sub Relatorio_Dos_Pedidos_Gerados_Recusa_Sem_Pedido()
        Dim Controlador As New Classe_Movimento_Encomendas_Pedido_Compra
        Assert.Equal("Pedido", Assert.Throws(Of Campo_Incorreto)(Sub() Controlador.Abrir_Relatorio_Pedidos_Gerados()).Nome_Campo)
    End Sub

    ''' <summary>
    ''' The price table chosen in the purchase orders' settings (by the value its list gives) is the one the purchase order
    ''' generated from an order takes its item's price from, and the operation whose code is typed beside it is kept as the
    ''' purchase order's.
    ''' </summary>
    <Fact>
    Public Sub Pedido_De_Compra_Gerado_Leva_A_Tabela_De_Preco_Escolhida()
        Const Painel = "UC_Encomenda_Pedido_Compra_Configuracoes"
        Dim Atacado As New Tabelas_Preco With {.Ordem = 4, .Nome = "Atacado"}
        Dim Linhas As New Dictionary(Of String, IEnumerable) From {
            {"Encomendas", {New Encomendas With {.Ordem = 1, .Ordem_Fornecedor = 9, .Ordem_Filial = 3, .Ordem_Prod_Serv = 5, .Quantidade = 2D}}},
            {"Prod_Serv", {New Prod_Serv With {.Ordem = 5, .Codigo = "P5", .Nome = "Produto", .Tipo = "P"}}},
            {"Prod_Serv_Precos", {New Prod_Serv_Precos With {.Ordem_Prod_Serv = 5, .Ordem_Tabela_Preco = 4, .Preco = 7.5D}}},
            {"Operacoes", {New Operacoes With {.Ordem = 6, .Codigo = "OP", .Nome = "Pedido de compra"}}}}
        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Compra As New Classe_Movimento_Encomendas_Pedido_Compra
                Campos_Ligados_Testes.Escrever(Compra, Campos_Ligados_Testes.Caminho(Painel, "Tabelas_Preco", "SelectedValue"),
                                               Campos_Ligados_Testes.Ler(Atacado, Campos_Ligados_Testes.Caminho(Painel, "Tabelas_Preco", "SelectedValuePath")))
                Campos_Ligados_Testes.Escrever(Campos_Ligados_Testes.Ler(Compra, Campos_Ligados_Testes.Caminho(Painel, "Operacao", "DataContext")), Campos_Ligados_Testes.Caminho(Painel, "Operacao", "Text"), "OP")
                Compra.Controlador_Configuracoes.Salvar_Configuracoes(True)
                Compra.Gera_Pedidos_Compra(Nothing, New List(Of View_Encomendas) From {New View_Encomendas With {.Ordem = 1}}).Wait()
            End Sub, Linhas)
        Assert.Equal(6, CInt(Servidor.Inserida("View_Movimento_Pesquisa")("Ordem_Operacao")))
        Dim Item = Servidor.Inserida("View_Movimento_Prod_Serv")
        Assert.Equal(4, CInt(Item("Ordem_Tabela_Preco")))
        Assert.Equal(7.5D, CDec(Item("Preco_Unitario")))
    End Sub

    ''' <summary>
    ''' Gerar Pedido on the orders screen with no purchase order operation opens the purchase orders' settings; the operation
    ''' typed there (OP) and written is the one the next Gerar Pedido sees and writes the order's purchase order with.
    ''' </summary>
    <Fact>
    Public Sub Operacao_Configurada_Pelo_Gerar_Pedido_E_A_Do_Pedido_Da_Encomenda()
        Const Painel = "UC_Encomenda_Pedido_Compra_Configuracoes"
        Dim Linhas As New Dictionary(Of String, IEnumerable) From {
            {"Encomendas", {New Encomendas With {.Ordem = 1, .Ordem_Fornecedor = 9, .Ordem_Filial = 3, .Ordem_Prod_Serv = 5, .Quantidade = 2D}}},
            {"Prod_Serv", {New Prod_Serv With {.Ordem = 5, .Codigo = "P5", .Nome = "Produto", .Tipo = "P"}}},
            {"Operacoes", {New Operacoes With {.Ordem = 6, .Codigo = "OP", .Nome = "Pedido de compra"}}}}
        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Compra As New Classe_Movimento_Encomendas_Pedido_Compra
                Dim Encomendas = Compra.Controlador_Encomenda
                Encomendas.Acha1(1L)
                Assert.Equal(0, Encomendas.Controlador_Configuracao.ORDEM_MOVIMENTO_PEDIDO_COMPRA)
                Campos_Ligados_Testes.Escrever(Campos_Ligados_Testes.Ler(Compra, Campos_Ligados_Testes.Caminho(Painel, "Operacao", "DataContext")), Campos_Ligados_Testes.Caminho(Painel, "Operacao", "Text"), "OP")
                Compra.Controlador_Configuracoes.Salvar_Configuracoes(False)
                Assert.Equal(6, Encomendas.Controlador_Configuracao.ORDEM_MOVIMENTO_PEDIDO_COMPRA)
                Encomendas.Consultar_Pedido_Compra_Encomenda().Wait()
            End Sub, Linhas)
        Assert.Equal(6, CInt(Servidor.Inserida("View_Movimento_Pesquisa")("Ordem_Operacao")))
    End Sub

End Class
