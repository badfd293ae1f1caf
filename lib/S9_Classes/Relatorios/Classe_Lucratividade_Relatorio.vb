Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' Report of the profitability of the sales grouped (Agrupar_Por): the items sold in a period in the branch (required),
''' of the seller, class of customers and of the products of the supplier, manufacturer, class, subclass, group,
''' family and searches chosen (all when none; the supplier, manufacturer and search filters in the Corporate edition
''' only), each costing its quantity at the product's cost in the branch (Tabela_Custo: its cost price or its average
''' cost; no table keeps the cost an item had when it was sold). Per group: quantity, sales, cost, profit and margin
''' on the sales. Pesquisar reads them and raises Pesquisa_Concluida; Abrir_Relatorio prints them.
''' </summary>
Public Class Classe_Lucratividade_Relatorio
    Inherits Classe_Relatorio_Periodo

    Public Enum Tabelas_Custo
        Preco_Custo
        Custo_Medio
    End Enum

    Public Enum Agrupamentos
        Classe
        Subclasse
        Grupo
        Familia
        Fabricante
        Produto
        Vendedor
    End Enum

    Public Event Pesquisa_Concluida As Pesquisa_ConcluidaEventHandler

    Private Shared ReadOnly Property Conexao As String
        Get
            Return Ambiente.Banco_Dados.Conexao_Shop9
        End Get
    End Property

    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais, Detalhe_Sub_Tabela_Padrao)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Fornecedor As New Detalhes_Sub_Tabela(Of Cli_For)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Vendedor As New Detalhes_Sub_Tabela(Of Funcionarios)(Conexao, "Codigo", "Apelido", "Ordem")
    Public ReadOnly Property Detalhe_Classe_Cliente As New Detalhes_Sub_Tabela(Of Cli_For_Classes)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Fabricante As New Detalhes_Sub_Tabela(Of Fabricantes)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Classe As New Detalhes_Sub_Tabela(Of Classes)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_SubClasse As New Detalhes_Sub_Tabela(Of Subclasses)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Grupo As New Detalhes_Sub_Tabela(Of Grupos)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Familia As New Detalhes_Sub_Tabela(Of Familias)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Pesquisa1 As New Detalhes_Sub_Tabela(Of Pesquisa1)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Pesquisa2 As New Detalhes_Sub_Tabela(Of Pesquisa2)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Pesquisa3 As New Detalhes_Sub_Tabela(Of Pesquisa3)(Conexao, "Codigo", "Nome", "Ordem")

    ''' <summary>The names the company gives its three product searches.</summary>
    Public ReadOnly Property Pesquisa1 As String = Ambiente.Configuracao_Produto.PESQUISA_1
    Public ReadOnly Property Pesquisa2 As String = Ambiente.Configuracao_Produto.PESQUISA_2
    Public ReadOnly Property Pesquisa3 As String = Ambiente.Configuracao_Produto.PESQUISA_3

    Public ReadOnly Property Lista_Tabelas_Custo As Tabelas_Custo() = {Tabelas_Custo.Preco_Custo, Tabelas_Custo.Custo_Medio}
    Public Property Tabela_Custo As Tabelas_Custo = Tabelas_Custo.Preco_Custo
    Public ReadOnly Property Lista_Agrupamentos As Agrupamentos() = {Agrupamentos.Classe, Agrupamentos.Subclasse, Agrupamentos.Grupo, Agrupamentos.Familia,
                                                                     Agrupamentos.Fabricante, Agrupamentos.Produto, Agrupamentos.Vendedor}
    Public Property Agrupar_Por As Agrupamentos = Agrupamentos.Classe
    ''' <summary>The cost is the cost price (CMV) or the average cost (CMMV): Tabela_Custo by the screen's two choices.</summary>
    Public Property Custo_CMV As Boolean
        Get
            Return Tabela_Custo = Tabelas_Custo.Preco_Custo
        End Get
        Set(value As Boolean)
            If value Then Tabela_Custo = Tabelas_Custo.Preco_Custo
        End Set
    End Property
    Public Property Custo_CMMV As Boolean
        Get
            Return Tabela_Custo = Tabelas_Custo.Custo_Medio
        End Get
        Set(value As Boolean)
            If value Then Tabela_Custo = Tabelas_Custo.Custo_Medio
        End Set
    End Property
    ''' <summary>The groups by profit (the most profitable first), sales, margin or name.</summary>
    Public ReadOnly Property Lista_Ordem As String() = {"Lucro", "Venda", "Margem", "Nome"}
    Public Property Ordem As String = "Lucro"

    ''' <summary>The lines in the order chosen.</summary>
    Public Function Ordenar(Linhas As IEnumerable(Of Linha_Lucratividade)) As List(Of Linha_Lucratividade)
        Select Case Ordem
            Case "Venda" : Return Linhas.OrderByDescending(Function(L) L.Venda).ThenBy(Function(L) L.Grupo).ToList()
            Case "Margem" : Return Linhas.OrderByDescending(Function(L) L.Margem).ThenBy(Function(L) L.Grupo).ToList()
            Case "Nome" : Return Linhas.OrderBy(Function(L) L.Grupo).ToList()
        End Select
        Return Linhas.OrderByDescending(Function(L) L.Lucro).ThenBy(Function(L) L.Grupo).ToList()
    End Function

    ''' <summary>The groups read by the last search, the most profitable first.</summary>
    Public Property Lista As New List(Of Linha_Lucratividade)


    ''' <summary>Branch and dates required; the supplier, manufacturer and search filters refused outside the Corporate edition.</summary>
    Private Sub Validar()
        If Chave_Filtro(Detalhe_Filial) = 0 Then Throw New Campo_Obrigatorio_Branco("Filial", "O campo 'Filial' deve ser preenchido.")
        Validar_Periodo()
        If Ambiente.Seguranca.Habilita_Corporate Then Exit Sub
        For Each Filtro In {Tuple.Create(CType(Detalhe_Fornecedor, Detalhes_Sub_Tabela), "Fornecedor"), Tuple.Create(CType(Detalhe_Fabricante, Detalhes_Sub_Tabela), "Fabricante"),
                            Tuple.Create(CType(Detalhe_Pesquisa1, Detalhes_Sub_Tabela), "Pesquisa 1"), Tuple.Create(CType(Detalhe_Pesquisa2, Detalhes_Sub_Tabela), "Pesquisa 2"),
                            Tuple.Create(CType(Detalhe_Pesquisa3, Detalhes_Sub_Tabela), "Pesquisa 3")}
            If Chave_Filtro(Filtro.Item1) <> 0 Then Throw New Campo_Corporate(Filtro.Item2, Ambiente.Sistema.Mensagem_Padrao_Para_Corporate)
        Next
    End Sub

    ''' <summary>
    ''' Adds up the items sold (group, quantity, value sold, unit cost) per group: the cost is the quantity at the unit
    ''' cost, the profit what was sold less the cost, the margin the profit's share of the sales (in %, two
    ''' decimals); the most profitable group first.
    ''' </summary>
    Public Shared Function Agrupar(Itens As IEnumerable(Of Tuple(Of String, Decimal, Decimal, Decimal))) As List(Of Linha_Lucratividade)
        Return (From I In Itens
                Group I By Grupo = I.Item1 Into Do_Grupo = Group
                Let Venda = Do_Grupo.Sum(Function(X) X.Item3), Custo = Do_Grupo.Sum(Function(X) X.Item2 * X.Item4)
                Select New Linha_Lucratividade With {.Grupo = Grupo, .Quantidade = Do_Grupo.Sum(Function(X) X.Item2), .Venda = Venda, .Custo = Custo,
                                                     .Lucro = Venda - Custo, .Margem = If(Venda = 0, 0, Math.Round((Venda - Custo) * 100 / Venda, 2))}).
               OrderByDescending(Function(L) L.Lucro).ThenBy(Function(L) L.Grupo).ToList()
    End Function

    ''' <summary>Reads and groups the items sold of the filters (Lista); Pesquisa_Concluida follows.</summary>
    Public Sub Pesquisar()
        Validar()
        Dim Saida = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Operacao.Saida))
        Dim Inicio = Data_Inicial.Value.Date, Fim = Data_Final.Value.Date.AddDays(1)
        Dim Filial = Chave_Filtro(Detalhe_Filial), Fornecedor = Chave_Filtro(Detalhe_Fornecedor), Vendedor = Chave_Filtro(Detalhe_Vendedor), Classe_Cliente = Chave_Filtro(Detalhe_Classe_Cliente)
        Dim Classe = Chave_Filtro(Detalhe_Classe), Subclasse = Chave_Filtro(Detalhe_SubClasse), Grupo = Chave_Filtro(Detalhe_Grupo), Familia = Chave_Filtro(Detalhe_Familia)
        Dim Fabricante = Chave_Filtro(Detalhe_Fabricante), P1 = Chave_Filtro(Detalhe_Pesquisa1), P2 = Chave_Filtro(Detalhe_Pesquisa2), P3 = Chave_Filtro(Detalhe_Pesquisa3)
        Dim Medio = Tabela_Custo = Tabelas_Custo.Custo_Medio
        Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
            Dim Fornecedores = Contexto.Set(Of Prod_Serv_Fornecedores)()
            Dim Custos = Contexto.Set(Of Prod_Serv_Filial)().Where(Function(F) F.Ordem_Filial = Filial)
            Dim Itens = (From I In Contexto.Set(Of View_Movimento_Prod_Serv)().AsNoTracking()
                         Join M In Sem_Orcamentos(Contexto.Set(Of Movimento)()) On I.Ordem_Movimento Equals M.Ordem
                         Join C In Contexto.Set(Of Cli_For)() On M.Ordem_Cli_For Equals C.Ordem
                         Join P In Contexto.Set(Of Prod_Serv)() On I.Ordem_Prod_Serv Equals CType(P.Ordem, Integer?)
                         Where M.Entrada_Saida = Saida AndAlso Not M.Apagado AndAlso Not I.Linha_Excluida AndAlso
                               M.Ordem_Filial = Filial AndAlso M.Data >= Inicio AndAlso M.Data < Fim AndAlso
                               (Vendedor = 0 OrElse M.Ordem_Vendedor1 = Vendedor) AndAlso (Classe_Cliente = 0 OrElse C.Ordem_Classe = Classe_Cliente) AndAlso
                               (Classe = 0 OrElse P.Ordem_Classe = Classe) AndAlso (Subclasse = 0 OrElse P.Ordem_Subclasse = Subclasse) AndAlso
                               (Grupo = 0 OrElse P.Ordem_Grupo = Grupo) AndAlso (Familia = 0 OrElse P.Ordem_Familia = Familia) AndAlso
                               (Fabricante = 0 OrElse P.Ordem_Fabricante = Fabricante) AndAlso
                               (P1 = 0 OrElse P.Ordem_Pesquisa1 = P1) AndAlso (P2 = 0 OrElse P.Ordem_Pesquisa2 = P2) AndAlso (P3 = 0 OrElse P.Ordem_Pesquisa3 = P3) AndAlso
                               (Fornecedor = 0 OrElse Fornecedores.Any(Function(F) F.Ordem_Prod_Serv = P.Ordem AndAlso F.Ordem_Cli_For = Fornecedor))
                         Select Produto = P.Ordem, P.Codigo, P.Nome, P.Ordem_Classe, P.Ordem_Subclasse, P.Ordem_Grupo, P.Ordem_Familia, P.Ordem_Fabricante,
                                M.Ordem_Vendedor1, I.Quantidade, I.Preco_Total_Com_Desconto,
                                Custo = Custos.Where(Function(F) F.Ordem_Prod_Serv = P.Ordem).Select(Function(F) CType(If(Medio, F.Preco_Custo_Medio, F.Preco_Custo), Decimal?)).FirstOrDefault()).ToList()
            Dim Nomes As Dictionary(Of Integer, String)
            Select Case Agrupar_Por
                Case Agrupamentos.Classe : Nomes = Contexto.Set(Of Classes)().AsNoTracking().ToDictionary(Function(X) X.Ordem, Function(X) X.Codigo & " - " & X.Nome)
                Case Agrupamentos.Subclasse : Nomes = Contexto.Set(Of Subclasses)().AsNoTracking().ToDictionary(Function(X) X.Ordem, Function(X) X.Codigo & " - " & X.Nome)
                Case Agrupamentos.Grupo : Nomes = Contexto.Set(Of Grupos)().AsNoTracking().ToDictionary(Function(X) X.Ordem, Function(X) X.Codigo & " - " & X.Nome)
                Case Agrupamentos.Familia : Nomes = Contexto.Set(Of Familias)().AsNoTracking().ToDictionary(Function(X) X.Ordem, Function(X) X.Codigo & " - " & X.Nome)
                Case Agrupamentos.Fabricante : Nomes = Contexto.Set(Of Fabricantes)().AsNoTracking().ToDictionary(Function(X) X.Ordem, Function(X) X.Codigo & " - " & X.Nome)
                Case Agrupamentos.Vendedor : Nomes = Contexto.Set(Of Funcionarios)().AsNoTracking().ToDictionary(Function(X) X.Ordem, Function(X) X.Codigo & " - " & X.Apelido)
                Case Else : Nomes = Itens.GroupBy(Function(X) X.Produto).ToDictionary(Function(X) X.Key, Function(X) X.First().Codigo & " - " & X.First().Nome)
            End Select
            Lista = Ordenar(Agrupar(Itens.Select(Function(I)
                                             Dim Chave As Integer
                                             Select Case Agrupar_Por
                                                 Case Agrupamentos.Classe : Chave = I.Ordem_Classe
                                                 Case Agrupamentos.Subclasse : Chave = I.Ordem_Subclasse
                                                 Case Agrupamentos.Grupo : Chave = I.Ordem_Grupo
                                                 Case Agrupamentos.Familia : Chave = I.Ordem_Familia
                                                 Case Agrupamentos.Fabricante : Chave = I.Ordem_Fabricante
                                                 Case Agrupamentos.Vendedor : Chave = I.Ordem_Vendedor1
                                                 Case Else : Chave = I.Produto
                                             End Select
                                             Return Tuple.Create(If(Nomes.ContainsKey(Chave), Nomes(Chave), "Sem " & JaltaRio_Funcoes.Ex_Enumeradores.Ler_Nome(Agrupar_Por).ToLower()),
                                                                 I.Quantidade, I.Preco_Total_Com_Desconto, If(I.Custo, 0D))
                                         End Function)))
        End Using
        RaiseEvent Pesquisa_Concluida(Me, New Pesquisa_ConcluidaEventArgs(Lista.Count, Lista, Nothing))
    End Sub

    ''' <summary>Prints the groups read with their quantity, sales, cost, profit and margin, and the totals.</summary>
    Public Sub Abrir_Relatorio()
        Dim Layout As New Modelo_Relatorio("Lucratividade por " & JaltaRio_Funcoes.Ex_Enumeradores.Ler_Nome(Agrupar_Por))
        Layout.Coluna("Grupo", JaltaRio_Funcoes.Ex_Enumeradores.Ler_Nome(Agrupar_Por)).Coluna("Quantidade", "Quantidade", "N3", True).
            Coluna("Venda", "Vendas", "N2", True).Coluna("Custo", "Custo", "N2", True).Coluna("Lucro", "Lucro", "N2", True).Coluna("Margem", "Margem %", "N2")
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Layout.Cabecalho.Add(New Campo_Relatorio("Período") With {.Text = Data_Inicial.Value.ToString("dd/MM/yyyy") & " a " & Data_Final.Value.ToString("dd/MM/yyyy")})
        Layout.Cabecalho.Add(New Campo_Relatorio("Custo") With {.Text = If(Tabela_Custo = Tabelas_Custo.Custo_Medio, "Custo médio atual", "Preço de custo atual")})
        Layout.Filtro("Filial", Detalhe_Filial.Valor_Detalhe)
        Layout.Filtro("Fornecedor", Detalhe_Fornecedor.Valor_Detalhe)
        Layout.Filtro("Vendedor", Detalhe_Vendedor.Valor_Detalhe)
        Layout.Filtro("Classe de Clientes", Detalhe_Classe_Cliente.Valor_Detalhe)
        Layout.Filtro("Fabricante", Detalhe_Fabricante.Valor_Detalhe)
        Layout.Filtro("Classe", Detalhe_Classe.Valor_Detalhe)
        Layout.Filtro("Subclasse", Detalhe_SubClasse.Valor_Detalhe)
        Layout.Filtro("Grupo", Detalhe_Grupo.Valor_Detalhe)
        Layout.Filtro("Família", Detalhe_Familia.Valor_Detalhe)
        Layout.Filtro(Pesquisa1, Detalhe_Pesquisa1.Valor_Detalhe)
        Layout.Filtro(Pesquisa2, Detalhe_Pesquisa2.Valor_Detalhe)
        Layout.Filtro(Pesquisa3, Detalhe_Pesquisa3.Valor_Detalhe)
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        Relatorio.Abrir(Lista, Layout)
    End Sub

End Class
