Imports System.Collections.ObjectModel
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' Analytic report of the sales over several periods: for each period added to Lista_Datas (up to six, as the screen
''' allows), the products sold in it (items of exit movements not deleted), each with its quantity and value, of the
''' branch, supplier, maker, class, subclass, group, family, searches, customer, customer class, sellers and
''' commissioned person chosen (all when none) and of the customers of the city, neighbourhood and state typed, under each
''' period (Agrupamento Período) or each product (Produto), in the order chosen (Ordem), or one line per period (Tipo
''' Sintético); a supplier code may be shown for the product's (Utilizar_Outro_Tipo_Codigo_Produto). Pesquisar_Vendas
''' reads them; Abrir_Relatorio prints them.
''' </summary>
Public Class Classe_Vendas_Por_Periodo_Relatorio
    Inherits JaltaRio_Classe_Dados.BindableBase

    Private Shared ReadOnly Property Conexao As String
        Get
            Return Ambiente.Banco_Dados.Conexao_Shop9
        End Get
    End Property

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
    Public ReadOnly Property Detalhe_Classe_Cliente As New Detalhes_Sub_Tabela(Of Cli_For_Classes)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Vendedor1 As New Detalhes_Sub_Tabela(Of Funcionarios)(Conexao, "Codigo", "Apelido", "Ordem")
    Public ReadOnly Property Detalhe_Vendedor2 As New Detalhes_Sub_Tabela(Of Funcionarios)(Conexao, "Codigo", "Apelido", "Ordem")
    Public ReadOnly Property Detalhe_Comissionado As New Detalhes_Sub_Tabela(Of Cli_For)(Conexao, "Codigo", "Nome", "Ordem")

    ''' <summary>The names the settings give the three product searches.</summary>
    Public ReadOnly Property Pesquisa1 As String = Ambiente.Configuracao_Produto.PESQUISA_1
    Public ReadOnly Property Pesquisa2 As String = Ambiente.Configuracao_Produto.PESQUISA_2
    Public ReadOnly Property Pesquisa3 As String = Ambiente.Configuracao_Produto.PESQUISA_3

    ''' <summary>The customers' city, neighbourhood and state the sales are of (any when blank).</summary>
    Public Property Cidade As String = ""
    Public Property Bairro As String = ""
    Public Property Estado As String = ""

    Public ReadOnly Property Lista_Tipo As String() = {"Analítico", "Sintético"}
    Public Property Tipo As String = "Analítico"
    Public ReadOnly Property Lista_Agrupamento As String() = {"Período", "Produto"}
    Public Property Agrupamento As String = "Período"
    Public ReadOnly Property Lista_Ordem As String() = {"Nome", "Código", "Quantidade", "Valor"}
    Public Property Ordem As String = "Nome"

    ''' <summary>The supplier code Tipo_Codigo_Trocar (1 to 6, Classe_Inventario_Relatorio.Tipo_Lista_Codigo_Trocar) is shown instead of the product's own.</summary>
    Public Property Utilizar_Outro_Tipo_Codigo_Produto As Boolean
    Public Property Tipo_Codigo_Trocar As Integer = 1

    ''' <summary>The periods of the report, in the order added.</summary>
    Public ReadOnly Property Lista_Datas As New ObservableCollection(Of Classe_Vendas_Por_Periodo_Relatorio_Datas)

    ''' <summary>The products per period read by the last search.</summary>
    Public Property Lista As New List(Of Linha_Venda_Periodo_Produto)

    Public Sub Adicionar_Datas(Data As Classe_Vendas_Por_Periodo_Relatorio_Datas)
        Lista_Datas.Add(Data)
    End Sub

    Public Sub Remove_Data(Data As Classe_Vendas_Por_Periodo_Relatorio_Datas)
        Lista_Datas.Remove(Data)
    End Sub

    ''' <summary>A branch typed that names no branch is refused, and at least one period is required.</summary>
    Private Sub Validar()
        If Not String.IsNullOrWhiteSpace(Convert.ToString(Detalhe_Filial.Valor_Chave)) AndAlso Detalhe_Filial.Valor_Salvar Is Nothing Then
            Throw New Campo_Incorreto("Filial Acesso", "Filial não encontrada.")
        End If
        If Lista_Datas.Count = 0 Then Throw New Campo_Obrigatorio_Branco("Datas", "Adicione ao menos um intervalo de datas.")
    End Sub

    ''' <summary>
    ''' For each period, in the order added, the products of the items whose sale is dated in it (from its first to its
    ''' last day, both included), in the order chosen (name, code, quantity or value, the larger first), with the quantity
    ''' and value sold; an item falls in every period that holds its date. Grouped by product, the products come in that
    ''' order with their periods under each; Sintético gives one line per period. Codigos: the code shown for a product
    ''' code (a supplier code), when it has one.
    ''' </summary>
    Public Function Totalizar(Vendas As IEnumerable(Of Movimento), Itens As IEnumerable(Of View_Movimento_Prod_Serv),
                              Optional Codigos As IDictionary(Of String, String) = Nothing) As List(Of Linha_Venda_Periodo_Produto)
        Dim Vendidos = (From I In Itens Join M In Vendas On I.Ordem_Movimento Equals M.Ordem Where M.Data.HasValue Select Dia = M.Data.Value.Date, Item = I).ToList()
        Dim Linhas = (From P In Lista_Datas
                      From Produto In (From V In Vendidos Where V.Dia >= P.Data_Inicial.Value.Date AndAlso V.Dia <= P.Data_Final.Value.Date
                                       Group V.Item By V.Item.Codigo, V.Item.Nome Into Do_Produto = Group)
                      Let Codigo = If(Codigos IsNot Nothing AndAlso Codigos.ContainsKey(Produto.Codigo), Codigos(Produto.Codigo), Produto.Codigo)
                      Select New Linha_Venda_Periodo_Produto With {.Periodo = P.ToString(), .Codigo = Codigo, .Nome = Produto.Nome, .Produto = Codigo & " - " & Produto.Nome,
                                                                   .Quantidade = Produto.Do_Produto.Sum(Function(I) I.Quantidade),
                                                                   .Valor = Produto.Do_Produto.Sum(Function(I) I.Preco_Total_Com_Desconto)}).ToList()
        If Tipo = "Sintético" Then
            Return Linhas.GroupBy(Function(L) L.Periodo).Select(Function(G) New Linha_Venda_Periodo_Produto With {
                .Periodo = G.Key, .Produto = G.Key, .Quantidade = G.Sum(Function(L) L.Quantidade), .Valor = G.Sum(Function(L) L.Valor)}).ToList()
        End If
        Dim Ordem_Periodo = Lista_Datas.Select(Function(P) P.ToString()).ToList()
        Dim Ordenadas As IEnumerable(Of Linha_Venda_Periodo_Produto)
        If Agrupamento = "Produto" Then
            Dim Produtos = Ordenar(Linhas.GroupBy(Function(L) L.Produto).Select(Function(G) New Linha_Venda_Periodo_Produto With {
                .Produto = G.Key, .Codigo = G.First().Codigo, .Nome = G.First().Nome, .Quantidade = G.Sum(Function(L) L.Quantidade), .Valor = G.Sum(Function(L) L.Valor)})).
                Select(Function(L) L.Produto).ToList()
            Ordenadas = Linhas.OrderBy(Function(L) Produtos.IndexOf(L.Produto)).ThenBy(Function(L) Ordem_Periodo.IndexOf(L.Periodo))
        Else
            Ordenadas = Linhas.GroupBy(Function(L) L.Periodo).SelectMany(Function(G) Ordenar(G))
        End If
        Return Ordenadas.ToList()
    End Function

    ''' <summary>The lines in the order chosen: by name, code, or the larger quantity or value first.</summary>
    Private Function Ordenar(Linhas As IEnumerable(Of Linha_Venda_Periodo_Produto)) As IEnumerable(Of Linha_Venda_Periodo_Produto)
        Select Case Ordem
            Case "Código" : Return Linhas.OrderBy(Function(L) L.Codigo).ThenBy(Function(L) L.Nome)
            Case "Quantidade" : Return Linhas.OrderByDescending(Function(L) L.Quantidade).ThenBy(Function(L) L.Nome)
            Case "Valor" : Return Linhas.OrderByDescending(Function(L) L.Valor).ThenBy(Function(L) L.Nome)
        End Select
        Return Linhas.OrderBy(Function(L) L.Nome)
    End Function

    ''' <summary>Reads the sales and items of the filters from the first period's start to the last one's end and totals them per period and product.</summary>
    Public Sub Pesquisar_Vendas()
        Validar()
        Dim Saida = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Operacao.Saida))
        Dim Inicio = Lista_Datas.Min(Function(P) P.Data_Inicial.Value.Date), Fim = Lista_Datas.Max(Function(P) P.Data_Final.Value.Date).AddDays(1)
        Dim Filial = Chave_Filtro(Detalhe_Filial), Fornecedor = Chave_Filtro(Detalhe_Fornecedor), Cliente = Chave_Filtro(Detalhe_Cliente)
        Dim Classe_Cliente = Chave_Filtro(Detalhe_Classe_Cliente), Comissionado = Chave_Filtro(Detalhe_Comissionado)
        Dim Vendedor1 = Chave_Filtro(Detalhe_Vendedor1), Vendedor2 = Chave_Filtro(Detalhe_Vendedor2)
        Dim Fabricante = Chave_Filtro(Detalhe_Fabricante), Classe = Chave_Filtro(Detalhe_Classe), Subclasse = Chave_Filtro(Detalhe_SubClasse)
        Dim Grupo = Chave_Filtro(Detalhe_Grupos), Familia = Chave_Filtro(Detalhe_Familia)
        Dim P1 = Chave_Filtro(Detalhe_Pesquisa1), P2 = Chave_Filtro(Detalhe_Pesquisa2), P3 = Chave_Filtro(Detalhe_Pesquisa3)
        Dim Cidade_Cliente = If(Cidade, "").Trim(), Bairro_Cliente = If(Bairro, "").Trim(), Estado_Cliente = If(Estado, "").Trim()
        Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
            Dim Clientes = Contexto.Set(Of Cli_For)(), Fornecedores = Contexto.Set(Of Prod_Serv_Fornecedores)()
            Dim Vendas = Sem_Orcamentos(Contexto.Set(Of Movimento)().AsNoTracking()).
                Where(Function(M) M.Entrada_Saida = Saida AndAlso Not M.Apagado AndAlso M.Data >= Inicio AndAlso M.Data < Fim AndAlso
                                  (Filial = 0 OrElse M.Ordem_Filial = Filial) AndAlso (Cliente = 0 OrElse M.Ordem_Cli_For = Cliente) AndAlso
                                  (Classe_Cliente = 0 OrElse Clientes.Any(Function(C) C.Ordem = M.Ordem_Cli_For AndAlso C.Ordem_Classe = Classe_Cliente)) AndAlso
                                  (Cidade_Cliente = "" OrElse Clientes.Any(Function(C) C.Ordem = M.Ordem_Cli_For AndAlso C.Cidade = Cidade_Cliente)) AndAlso
                                  (Bairro_Cliente = "" OrElse Clientes.Any(Function(C) C.Ordem = M.Ordem_Cli_For AndAlso C.Bairro = Bairro_Cliente)) AndAlso
                                  (Estado_Cliente = "" OrElse Clientes.Any(Function(C) C.Ordem = M.Ordem_Cli_For AndAlso C.Estado = Estado_Cliente)) AndAlso
                                  (Vendedor1 = 0 OrElse M.Ordem_Vendedor1 = Vendedor1) AndAlso (Vendedor2 = 0 OrElse M.Ordem_Vendedor2 = Vendedor2))
            Dim Itens = From I In Contexto.Set(Of View_Movimento_Prod_Serv)().AsNoTracking()
                        Join M In Vendas On I.Ordem_Movimento Equals M.Ordem
                        Join P In Contexto.Set(Of Prod_Serv)() On I.Ordem_Prod_Serv Equals CType(P.Ordem, Integer?)
                        Where Not I.Linha_Excluida AndAlso (Comissionado = 0 OrElse I.Ordem_Comissionado = Comissionado) AndAlso
                              (Fabricante = 0 OrElse P.Ordem_Fabricante = Fabricante) AndAlso (Classe = 0 OrElse P.Ordem_Classe = Classe) AndAlso
                              (Subclasse = 0 OrElse P.Ordem_Subclasse = Subclasse) AndAlso (Grupo = 0 OrElse P.Ordem_Grupo = Grupo) AndAlso
                              (Familia = 0 OrElse P.Ordem_Familia = Familia) AndAlso
                              (P1 = 0 OrElse P.Ordem_Pesquisa1 = P1) AndAlso (P2 = 0 OrElse P.Ordem_Pesquisa2 = P2) AndAlso (P3 = 0 OrElse P.Ordem_Pesquisa3 = P3) AndAlso
                              (Fornecedor = 0 OrElse Fornecedores.Any(Function(F) F.Ordem_Prod_Serv = P.Ordem AndAlso F.Ordem_Cli_For = Fornecedor))
                        Select I
            Dim Lidos = Itens.ToList()
            Dim Codigos As Dictionary(Of String, String) = Nothing
            If Utilizar_Outro_Tipo_Codigo_Produto Then
                Dim Ordens = Lidos.Select(Function(I) I.Ordem_Prod_Serv).Distinct().ToList()
                Codigos = Classe_Inventario_Relatorio.Codigos_Fornecedor(Contexto.Set(Of Prod_Serv)().AsNoTracking().Where(Function(P) Ordens.Contains(P.Ordem)).ToList(), Tipo_Codigo_Trocar)
            End If
            Lista = Totalizar(Vendas.Where(Function(M) Itens.Any(Function(I) I.Ordem_Movimento = M.Ordem)).ToList(), Lidos, Codigos)
        End Using
    End Sub

    ''' <summary>Prints the products read under each period, with the period's and the grand totals.</summary>
    Public Sub Abrir_Relatorio()
        Dim Sintetico = Tipo = "Sintético", Por_Produto = Agrupamento = "Produto"
        Dim Layout As New Modelo_Relatorio("Vendas em Vários Períodos - " & Tipo)
        If Not Sintetico Then
            Layout.Campo_Grupo = If(Por_Produto, "Produto", "Periodo")
            Layout.Titulo_Grupo = If(Por_Produto, "Produto: ", "Período: ")
        End If
        Layout.Coluna(If(Sintetico OrElse Por_Produto, "Periodo", "Produto"), If(Sintetico OrElse Por_Produto, "Período", "Produto")).
            Coluna("Quantidade", "Quantidade", "N3", True).Coluna("Valor", "Valor Vendido", "N2", True)
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Layout.Filtro("Filial", Detalhe_Filial.Valor_Detalhe)
        Layout.Filtro("Fornecedor", Detalhe_Fornecedor.Valor_Detalhe)
        Layout.Filtro("Fabricante", Detalhe_Fabricante.Valor_Detalhe)
        Layout.Filtro("Classe", Detalhe_Classe.Valor_Detalhe)
        Layout.Filtro("Subclasse", Detalhe_SubClasse.Valor_Detalhe)
        Layout.Filtro("Grupo", Detalhe_Grupos.Valor_Detalhe)
        Layout.Filtro("Família", Detalhe_Familia.Valor_Detalhe)
        Layout.Filtro(Pesquisa1, Detalhe_Pesquisa1.Valor_Detalhe)
        Layout.Filtro(Pesquisa2, Detalhe_Pesquisa2.Valor_Detalhe)
        Layout.Filtro(Pesquisa3, Detalhe_Pesquisa3.Valor_Detalhe)
        Layout.Filtro("Cliente", Detalhe_Cliente.Valor_Detalhe)
        Layout.Filtro("Classe de Cliente", Detalhe_Classe_Cliente.Valor_Detalhe)
        Layout.Filtro("Vendedor 1", Detalhe_Vendedor1.Valor_Detalhe)
        Layout.Filtro("Vendedor 2", Detalhe_Vendedor2.Valor_Detalhe)
        Layout.Filtro("Comissionado", Detalhe_Comissionado.Valor_Detalhe)
        Layout.Filtro("Cidade", Cidade)
        Layout.Filtro("Bairro", Bairro)
        Layout.Filtro("Estado", Estado)
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        Relatorio.Abrir(Lista, Layout)
    End Sub

End Class
