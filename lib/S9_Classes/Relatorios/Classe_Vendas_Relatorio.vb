Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Relatorios
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' Report of the sales by kind of sale (the operation of each sale): the items sold in a period (sales not deleted),
''' of the branch, customer, sellers, commissioned person and of the products of the supplier, manufacturer, class,
''' subclass, group, family and searches 1 to 3 chosen (all when none), under their operation with its subtotals.
''' The report of series (Tipo_Relatorio Series) lists each serial number sold. Pesquisar_Vendas reads them and
''' raises Pesquisa_Concluida; Abrir_Relatorios prints them.
''' </summary>
Public Class Classe_Vendas_Relatorio
    Inherits Classe_Relatorio_Periodo

    Public Event Pesquisa_Concluida As Pesquisa_ConcluidaEventHandler

    Private Shared ReadOnly Property Conexao As String
        Get
            Return Ambiente.Banco_Dados.Conexao_Shop9
        End Get
    End Property

    Public Sub New(Tipo_Relatorio As Tipo_Relatorio_Venda_Compra)
        Me.Tipo_Relatorio = Tipo_Relatorio
    End Sub

    Public ReadOnly Property Tipo_Relatorio As Tipo_Relatorio_Venda_Compra

    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Fornecedor As New Detalhes_Sub_Tabela(Of Cli_For)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Fabricante As New Detalhes_Sub_Tabela(Of Fabricantes)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Classe As New Detalhes_Sub_Tabela(Of Classes)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_SubClasse As New Detalhes_Sub_Tabela(Of Subclasses)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Grupos As New Detalhes_Sub_Tabela(Of Grupos)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Familia As New Detalhes_Sub_Tabela(Of Familias)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Pesquisa1 As New Detalhes_Sub_Tabela(Of Pesquisa1)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Pesquisa2 As New Detalhes_Sub_Tabela(Of Pesquisa2)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Pesquisa3 As New Detalhes_Sub_Tabela(Of Pesquisa3)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Cliente As New Detalhes_Sub_Tabela(Of Cli_For)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Vendedor1 As New Detalhes_Sub_Tabela(Of Funcionarios)(Conexao, "Codigo", "Apelido", "Ordem")
    Public ReadOnly Property Detalhe_Vendedor2 As New Detalhes_Sub_Tabela(Of Funcionarios)(Conexao, "Codigo", "Apelido", "Ordem")
    Public ReadOnly Property Detalhe_Comissionado As New Detalhes_Sub_Tabela(Of Cli_For)(Conexao, "Codigo", "Nome", "Ordem")

    ''' <summary>The names the company gives its three product searches.</summary>
    Public ReadOnly Property Pesquisa1 As String = Ambiente.Configuracao_Produto.PESQUISA_1
    Public ReadOnly Property Pesquisa2 As String = Ambiente.Configuracao_Produto.PESQUISA_2
    Public ReadOnly Property Pesquisa3 As String = Ambiente.Configuracao_Produto.PESQUISA_3

    ''' <summary>The items (or serial numbers) read by the last search.</summary>
    Public Property Lista As New List(Of Linha_Venda_Relatorio)

    ''' <summary>Each item (Analítico) or one line per product of each operation (Sintético), in the order chosen under each operation.</summary>
    Public ReadOnly Property Lista_Tipos As String() = {"Analítico", "Sintético"}
    Public Property Tipo As String = "Analítico"
    Public ReadOnly Property Lista_Ordem As String() = {"Data", "Cliente", "Produto", "Total"}
    Public Property Ordem As String = "Data"
    ''' <summary>Trocar: the supplier code Tipo_Codigo_Trocar (1 to 6) is printed for the product's own.</summary>
    Public Property Utilizar_Outro_Tipo_Codigo_Produto As Boolean
    Public Property Tipo_Codigo_Trocar As Integer = 1

    ''' <summary>The lines printed: the items read in the order chosen, or one line per product of each operation adding them up.</summary>
    Public Function Montar_Linhas(Itens As IEnumerable(Of Linha_Venda_Relatorio)) As List(Of Linha_Venda_Relatorio)
        If Tipo = "Sintético" Then
            Itens = Itens.GroupBy(Function(L) New With {Key L.Operacao, Key L.Codigo, Key L.Produto}).
                Select(Function(G) New Linha_Venda_Relatorio With {.Operacao = G.Key.Operacao, .Codigo = G.Key.Codigo, .Produto = G.Key.Produto,
                                                                   .Quantidade = G.Sum(Function(L) L.Quantidade), .Total = G.Sum(Function(L) L.Total)})
        End If
        Dim Por_Operacao = Itens.OrderBy(Function(L) L.Operacao)
        Select Case Ordem
            Case "Cliente" : Return Por_Operacao.ThenBy(Function(L) L.Cliente).ThenBy(Function(L) L.Data).ToList()
            Case "Produto" : Return Por_Operacao.ThenBy(Function(L) L.Produto).ThenBy(Function(L) L.Data).ToList()
            Case "Total" : Return Por_Operacao.ThenByDescending(Function(L) L.Total).ToList()
        End Select
        Return Por_Operacao.ThenBy(Function(L) L.Data).ThenBy(Function(L) L.Sequencia).ToList()
    End Function


    ''' <summary>Dates required, the final one not before the first; a branch typed that names no branch is refused.</summary>
    Private Sub Validar()
        Validar_Periodo()
        If Not String.IsNullOrWhiteSpace(Convert.ToString(Detalhe_Filial.Valor_Chave)) AndAlso Detalhe_Filial.Valor_Salvar Is Nothing Then
            Throw New Campo_Incorreto("Filial", "O código informado em 'Filial' não existe.")
        End If
    End Sub

    ''' <summary>The items sold of the filters, each with its sale, operation, customer and product (by date and sale).</summary>
    Public Sub Pesquisar_Vendas()
        Validar()
        Dim Erro As Exception = Nothing
        Try
            Dim Saida = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Operacao.Saida))
            Dim Inicio = Data_Inicial.Value.Date, Fim = Data_Final.Value.Date.AddDays(1)
            Dim Filial = Chave_Filtro(Detalhe_Filial), Cliente = Chave_Filtro(Detalhe_Cliente), Fornecedor = Chave_Filtro(Detalhe_Fornecedor)
            Dim Vendedor1 = Chave_Filtro(Detalhe_Vendedor1), Vendedor2 = Chave_Filtro(Detalhe_Vendedor2), Comissionado = Chave_Filtro(Detalhe_Comissionado)
            Dim Classe = Chave_Filtro(Detalhe_Classe), Subclasse = Chave_Filtro(Detalhe_SubClasse), Grupo = Chave_Filtro(Detalhe_Grupos), Familia = Chave_Filtro(Detalhe_Familia)
            Dim Fabricante = Chave_Filtro(Detalhe_Fabricante), P1 = Chave_Filtro(Detalhe_Pesquisa1), P2 = Chave_Filtro(Detalhe_Pesquisa2), P3 = Chave_Filtro(Detalhe_Pesquisa3)
            Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
                Dim Fornecedores = Contexto.Set(Of Prod_Serv_Fornecedores)()
                Dim Consulta = From I In Contexto.Set(Of View_Movimento_Prod_Serv)().AsNoTracking()
                               Join M In Sem_Orcamentos(Contexto.Set(Of Movimento)()) On I.Ordem_Movimento Equals M.Ordem
                               Join V In Contexto.Set(Of View_Movimento_Pesquisa)() On V.Ordem_Movimento Equals M.Ordem
                               Join O In Contexto.Set(Of Operacoes)() On V.Ordem_Operacao Equals O.Ordem
                               Join P In Contexto.Set(Of Prod_Serv)() On I.Ordem_Prod_Serv Equals CType(P.Ordem, Integer?)
                               Join C In Contexto.Set(Of Cli_For)() On M.Ordem_Cli_For Equals C.Ordem
                               Where M.Entrada_Saida = Saida AndAlso Not M.Apagado AndAlso Not I.Linha_Excluida AndAlso
                                     M.Data >= Inicio AndAlso M.Data < Fim AndAlso
                                     (Filial = 0 OrElse M.Ordem_Filial = Filial) AndAlso (Cliente = 0 OrElse M.Ordem_Cli_For = Cliente) AndAlso
                                     (Vendedor1 = 0 OrElse M.Ordem_Vendedor1 = Vendedor1) AndAlso (Vendedor2 = 0 OrElse M.Ordem_Vendedor2 = Vendedor2) AndAlso
                                     (Comissionado = 0 OrElse I.Ordem_Comissionado = Comissionado) AndAlso
                                     (Classe = 0 OrElse P.Ordem_Classe = Classe) AndAlso (Subclasse = 0 OrElse P.Ordem_Subclasse = Subclasse) AndAlso
                                     (Grupo = 0 OrElse P.Ordem_Grupo = Grupo) AndAlso (Familia = 0 OrElse P.Ordem_Familia = Familia) AndAlso
                                     (Fabricante = 0 OrElse P.Ordem_Fabricante = Fabricante) AndAlso
                                     (P1 = 0 OrElse P.Ordem_Pesquisa1 = P1) AndAlso (P2 = 0 OrElse P.Ordem_Pesquisa2 = P2) AndAlso (P3 = 0 OrElse P.Ordem_Pesquisa3 = P3) AndAlso
                                     (Fornecedor = 0 OrElse Fornecedores.Any(Function(F) F.Ordem_Prod_Serv = P.Ordem AndAlso F.Ordem_Cli_For = Fornecedor))
                               Select I.Ordem, Operacao = O.Nome, M.Data, M.Sequencia, Cliente_Nome = C.Nome, P.Codigo, P.Nome, I.Quantidade, I.Preco_Total_Com_Desconto
                Dim Itens = Consulta.ToList()
                If Tipo_Relatorio = Tipo_Relatorio_Venda_Compra.Series Then
                    Dim Ordens = Itens.Select(Function(I) I.Ordem).ToList()
                    Dim Series = Contexto.Set(Of View_Movimento_Prod_Serv_Serie)().AsNoTracking().
                        Where(Function(S) Ordens.Contains(S.Ordem_Movimento_Prod_Serv)).ToList().
                        ToLookup(Function(S) S.Ordem_Movimento_Prod_Serv, Function(S) S.Serie)
                    Lista = (From I In Itens From Serie In Series(I.Ordem)
                             Select New Linha_Venda_Relatorio With {.Operacao = I.Operacao, .Data = I.Data, .Sequencia = I.Sequencia,
                                                                     .Cliente = I.Cliente_Nome, .Codigo = I.Codigo, .Produto = I.Nome,
                                                                     .Serie = Serie, .Quantidade = 1D,
                                                                     .Total = If(I.Quantidade = 0, 0D, Math.Round(I.Preco_Total_Com_Desconto / I.Quantidade, 2))}).ToList()
                Else
                    Lista = Itens.Select(Function(I) New Linha_Venda_Relatorio With {.Operacao = I.Operacao, .Data = I.Data, .Sequencia = I.Sequencia,
                                                                                     .Cliente = I.Cliente_Nome, .Codigo = I.Codigo, .Produto = I.Nome,
                                                                                     .Quantidade = I.Quantidade, .Total = I.Preco_Total_Com_Desconto}).ToList()
                End If
                Dim Codigo_Trocado = Classe_Inventario_Relatorio.Trocador(Contexto.Set(Of Prod_Serv)().AsNoTracking(), Lista.Select(Function(L) L.Codigo), Utilizar_Outro_Tipo_Codigo_Produto, Tipo_Codigo_Trocar)
                For Each Linha In Lista
                    Linha.Codigo = Codigo_Trocado(Linha.Codigo)
                Next
                Lista = Montar_Linhas(Lista)
            End Using
        Catch ex As Exception
            Erro = ex
        End Try
        Dim Args As New Pesquisa_ConcluidaEventArgs(Lista.Count, Lista, Erro)
        RaiseEvent Pesquisa_Concluida(Me, Args)
        If Erro IsNot Nothing AndAlso Not Args.Handled Then Throw Erro
    End Sub

    ''' <summary>Prints the items read (Lista) under their operation, with the subtotals of each and the grand total.</summary>
    Public Sub Abrir_Relatorios()
        Dim Series = Tipo_Relatorio = Tipo_Relatorio_Venda_Compra.Series
        Dim Layout As New Modelo_Relatorio(If(Series, "Vendas de Séries", "Tipos de Venda"))
        Layout.Campo_Grupo = "Operacao"
        Layout.Titulo_Grupo = "Operação: "
        If Tipo <> "Sintético" Then Layout.Coluna("Data", "Data", "dd/MM/yyyy").Coluna("Sequencia", "Venda").Coluna("Cliente", "Cliente")
        Layout.Coluna("Codigo", "Código").Coluna("Produto", "Produto")
        If Series Then Layout.Coluna("Serie", "Série")
        Layout.Coluna("Quantidade", "Quantidade", "N3", True).Coluna("Total", "Total", "N2", True)
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Layout.Cabecalho.Add(New Campo_Relatorio("Período") With {.Text = Data_Inicial.Value.ToString("dd/MM/yyyy") & " a " & Data_Final.Value.ToString("dd/MM/yyyy")})
        Layout.Filtro("Filial", Detalhe_Filial.Valor_Detalhe)
        Layout.Filtro("Fornecedor", Detalhe_Fornecedor.Valor_Detalhe)
        Layout.Filtro("Cliente", Detalhe_Cliente.Valor_Detalhe)
        Layout.Filtro("Vendedor 1", Detalhe_Vendedor1.Valor_Detalhe)
        Layout.Filtro("Vendedor 2", Detalhe_Vendedor2.Valor_Detalhe)
        Layout.Filtro("Comissionado", Detalhe_Comissionado.Valor_Detalhe)
        Layout.Filtro("Fabricante", Detalhe_Fabricante.Valor_Detalhe)
        Layout.Filtro("Classe", Detalhe_Classe.Valor_Detalhe)
        Layout.Filtro("Subclasse", Detalhe_SubClasse.Valor_Detalhe)
        Layout.Filtro("Grupo", Detalhe_Grupos.Valor_Detalhe)
        Layout.Filtro("Família", Detalhe_Familia.Valor_Detalhe)
        Layout.Filtro(Pesquisa1, Detalhe_Pesquisa1.Valor_Detalhe)
        Layout.Filtro(Pesquisa2, Detalhe_Pesquisa2.Valor_Detalhe)
        Layout.Filtro(Pesquisa3, Detalhe_Pesquisa3.Valor_Detalhe)
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        Relatorio.Abrir(Lista, Layout)
    End Sub

End Class
