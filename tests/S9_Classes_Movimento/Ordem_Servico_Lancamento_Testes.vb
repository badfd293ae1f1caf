Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Ordem_Servico_Lancamento_Testes

    <Fact>
    Public Sub Aba_Geral_Exige_Cliente_E_Produto_Cadastrado_Ou_Pelo_Nome()
        Dim OS As New Classe_Saida_Tela_Ordem_Servico_Lancamento
        Assert.Equal("Cliente", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() OS.Validar_Dados_Aba_Geral()).Nome_Campo)

        OS.Linha = New S9_Classe_Dados.Movimento With {.Ordem_Cli_For = 3}
        Assert.Equal("Produto", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() OS.Validar_Dados_Aba_Geral()).Nome_Campo)

        OS.Controlador_Movimento_Ordem_Servico.Linha = New S9_Classe_Dados.Movimento_Ordem_Servico With {.Nome_Prod_Serv = "Geladeira"}
        OS.Validar_Dados_Aba_Geral()
    End Sub

    ''' <summary>A service or part typed with quantity and price but no product found is refused on "Produto".</summary>
    <Fact>
    Public Sub Item_Sem_Produto_E_Recusado()
        Dim OS As New Classe_Saida_Tela_Ordem_Servico_Lancamento
        Dim Item As New Movimento_Item_Saida With {.Quantidade = 1D, .Preco_Unitario = 50D}
        Assert.Equal("Produto", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() OS.Validar_Item(Item)).Nome_Campo)
        Item.Linha_Banco_Dados.Ordem_Prod_Serv = 4
        OS.Validar_Item(Item)
    End Sub

    ''' <summary>
    ''' The service order search (Tela_Movimento_Ordem_Servico_Buscas) lists the orders as the rows it selects
    ''' (Movimento_Ordem_Servico_Detalhe); a new order's data is saved under its movement's key, so the Ordem of the row
    ''' selected opens that order (Editar, Acha1).
    ''' </summary>
    <Fact>
    Public Sub Busca_Lista_As_Ordens_Que_Abre_Pela_Chave_Do_Movimento()
        Dim Busca As Classe_Saida_Tela_Ordem_Servico_Lancamento = Nothing
        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(Sub()
                                                                Busca = New Classe_Saida_Tela_Ordem_Servico_Lancamento
                                                                Busca.Pesquisar("")
                                                                Dim OS As New Classe_Movimento_Ordem_Servico
                                                                OS.Nova_Linha()
                                                                OS.Gravar_Linha(41)
                                                            End Sub)
        Assert.IsType(Of Collections.ObjectModel.ObservableCollection(Of S9_Classe_Dados.Movimento_Ordem_Servico_Detalhe))(Busca.Lista)
        Assert.Contains("[Movimento_Ordem_Servico_Detalhe]", Assert.Single(Servidor.Comandos, Function(C) C.Contains("[View_Movimento_Pesquisa]")))
        Assert.Equal(41, CInt(Servidor.Inserida("Movimento_Ordem_Servico")("Ordem")))
    End Sub

    ''' <summary>
    ''' An order written takes its movement's number, by which the screens find it; the next order started (Novo) shows
    ''' neither the customer nor the product of the last one.
    ''' </summary>
    <Fact>
    Public Sub OS_Gravada_Recebe_O_Numero_E_A_Seguinte_Comeca_Sem_Cliente_E_Produto()
        Dim OS As Classe_Saida_Tela_Ordem_Servico_Lancamento = Nothing
        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(Sub()
                                                                OS = New Classe_Saida_Tela_Ordem_Servico_Lancamento
                                                                OS.Nova_Linha()
                                                                OS.Codigo_Cli_For = 1001
                                                                OS.Nome_Cli_For = "Cliente Um"
                                                                OS.Controlador_Movimento_Ordem_Servico.Codigo_Prod_Serv = "P1"
                                                                OS.Gravar()
                                                                OS.Nova_Linha()
                                                            End Sub)
        Assert.Equal("1", Servidor.Inserida("Movimento_Ordem_Servico")("Numero"))
        Assert.Equal({"0", "", ""}, {CStr(OS.Codigo_Cli_For), OS.Nome_Cli_For, OS.Controlador_Movimento_Ordem_Servico.Codigo_Prod_Serv})
    End Sub

    ''' <summary>
    ''' An order opened again (Editar, Acha1) shows the customer it keeps, so leaving his box (which compares the code
    ''' shown with the customer read) keeps him.
    ''' </summary>
    <Fact>
    Public Sub OS_Aberta_De_Novo_Mostra_O_Seu_Cliente()
        Dim OS As Classe_Saida_Tela_Ordem_Servico_Lancamento = Nothing
        Consultas_Traduzidas_Testes.Servidor(Sub()
                                                 OS = New Classe_Saida_Tela_Ordem_Servico_Lancamento
                                                 Assert.True(OS.Acha1(41))
                                             End Sub, New Dictionary(Of String, IEnumerable) From {
                                                 {"Movimento", {New S9_Classe_Dados.Movimento With {.Ordem = 41, .Ordem_Cli_For = 7}}},
                                                 {"Cli_For", {New S9_Classe_Dados.Cli_For With {.Ordem = 7, .Codigo = "1001", .Nome = "Cliente Um", .Status = 1}}}})
        Assert.Equal({"1001", "Cliente Um"}, {CStr(OS.Codigo_Cli_For), OS.Nome_Cli_For})
    End Sub

    ''' <summary>The first service of an order opened again takes the order's services price table, as on a new order.</summary>
    <Fact>
    Public Sub Servico_Da_OS_Aberta_De_Novo_Segue_A_Tabela_Da_OS()
        Dim OS As Classe_Saida_Tela_Ordem_Servico_Lancamento = Nothing
        Consultas_Traduzidas_Testes.Servidor(Sub()
                                                 OS = New Classe_Saida_Tela_Ordem_Servico_Lancamento With {.Ordem_Tabela_Preco_Servico = 4}
                                                 OS.Acha1(41)
                                             End Sub, New Dictionary(Of String, IEnumerable) From {{"Movimento", {New S9_Classe_Dados.Movimento With {.Ordem = 41}}}})
        Assert.Equal(4, OS.Controlador_Itens.Linha.Linha_Banco_Dados.Ordem_Tabela_Preco)
    End Sub

    ''' <summary>
    ''' The product being serviced, chosen from the register (Seta_Prod_Serv, which then empties the row's name typed for
    ''' products without registration) and read again with its order, shows its name.
    ''' </summary>
    <Fact>
    Public Sub Produto_Cadastrado_Mostra_O_Seu_Nome()
        Dim Nomes As New List(Of String)
        Consultas_Traduzidas_Testes.Servidor(Sub()
                                                 Dim OS As New Classe_Movimento_Ordem_Servico
                                                 OS.Nova_Linha()
                                                 OS.Ordem_Prod_Serv = 10
                                                 OS.Nome_Prod_Serv = OS.Controlador_Prod_Serv.Linha.Nome
                                                 OS.Linha.Nome_Prod_Serv = ""
                                                 Nomes.Add(OS.Nome_Prod_Serv)
                                                 Dim Aberta As New Classe_Movimento_Ordem_Servico
                                                 Aberta.Acha1_Movimento(41)
                                                 Nomes.Add(Aberta.Nome_Prod_Serv)
                                             End Sub, New Dictionary(Of String, IEnumerable) From {
                                                 {"Prod_Serv", {New S9_Classe_Dados.Prod_Serv With {.Ordem = 10, .Codigo = "10", .Nome = "Geladeira"}}},
                                                 {"Movimento_Ordem_Servico", {New S9_Classe_Dados.Movimento_Ordem_Servico With {.Ordem = 41, .Ordem_Movimento = 41, .Ordem_Prod_Serv = 10, .Nome_Prod_Serv = ""}}}})
        Assert.Equal({"Geladeira", "Geladeira"}, Nomes)
    End Sub

    ''' <summary>The service order search (and the OS import) lists service orders only, with no detail filter too.</summary>
    <Fact>
    Public Sub Busca_Sem_Filtro_Lista_So_Ordens_De_Servico()
        Consultas_Traduzidas_Testes.Comandos(
            Sub()
                Using Contexto As New S9_Classe_Dados.S9DbContext(Sem_Servidor.Conexao)
                    Assert.Contains("[Movimento_Ordem_Servico]", New Classe_Saida_Tela_Ordem_Servico().Monta_Query_Pro(Contexto).ToString())
                End Using
            End Sub)
    End Sub

End Class
