Imports System.Data
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' Stock and sales by grade: for the branch (required) and the period, each product of the supplier, class, subclass,
''' group, family, manufacturer and searches chosen (all when none), one line per colour of its grade among the colours
''' chosen, with a column per size chosen (at most Maximo_Tamanhos, the columns a page holds) and the line's total:
''' its stock in the branch (the effected entries less exits, as Classe_ProdServ_Estoque) and what the branch sold of
''' it in the period (its exits), both or one of them by Tipo_Relatorio. Busca_Dados_Impressao reads them into a table;
''' Imprimir prints it.
''' </summary>
Public Class Classe_Estoque_Vendas_Relatorio
    Inherits Classe_Relatorio_Periodo

    Public Enum Tipos_Relatorio
        Estoque_E_Vendas
        Estoque
        Vendas
    End Enum

    Public Const Maximo_Tamanhos As Integer = 12
    Public Const Linha_Estoque As String = "Estoque"
    Public Const Linha_Vendas As String = "Vendas"

    Private Shared ReadOnly Property Conexao As String
        Get
            Return Ambiente.Banco_Dados.Conexao_Shop9
        End Get
    End Property

    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Fornecedor As New Detalhes_Sub_Tabela(Of Cli_For)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Classe As New Detalhes_Sub_Tabela(Of Classes)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Subclasse As New Detalhes_Sub_Tabela(Of Subclasses)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Grupo As New Detalhes_Sub_Tabela(Of Grupos)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Familia As New Detalhes_Sub_Tabela(Of Familias)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Fabricante As New Detalhes_Sub_Tabela(Of Fabricantes)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Pesquisa1 As New Detalhes_Sub_Tabela(Of Pesquisa1)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Pesquisa2 As New Detalhes_Sub_Tabela(Of Pesquisa2)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Pesquisa3 As New Detalhes_Sub_Tabela(Of Pesquisa3)(Conexao, "Codigo", "Nome", "Ordem")

    ''' <summary>The names the settings give the three product searches.</summary>
    Public ReadOnly Property Pesquisa1 As String = Ambiente.Configuracao_Produto.PESQUISA_1
    Public ReadOnly Property Pesquisa2 As String = Ambiente.Configuracao_Produto.PESQUISA_2
    Public ReadOnly Property Pesquisa3 As String = Ambiente.Configuracao_Produto.PESQUISA_3

    Public ReadOnly Property Lista_Tipos As Tipos_Relatorio() = {Tipos_Relatorio.Estoque_E_Vendas, Tipos_Relatorio.Estoque, Tipos_Relatorio.Vendas}
    Public Property Tipo_Relatorio As Tipos_Relatorio = Tipos_Relatorio.Estoque_E_Vendas

    ''' <summary>Lines whose total is above zero are left out (Não imprimir estoque/venda maior que zero).</summary>
    Public Property Nao_Imprimir_Maior_Zero As Boolean
    ''' <summary>The products by name or code; Trocar: the supplier code Tipo_Codigo_Trocar (1 to 6) for the product's own.</summary>
    Public ReadOnly Property Lista_Ordem As String() = {"Nome", "Código"}
    Public Property Ordem As String = "Nome"
    Public Property Utilizar_Outro_Tipo_Codigo_Produto As Boolean
    Public Property Tipo_Codigo_Trocar As Integer = 1

    ''' <summary>The sizes and colours registered, offered in the screen's lists.</summary>
    Public Property Tamanhos_Disponiveis As New List(Of Tamanhos)
    Public Property Cores_Disponiveis As New List(Of Cores)

    ''' <summary>The sizes and colours chosen in the screen's lists.</summary>
    Public ReadOnly Property Tamanhos_Selecionados As New List(Of Tamanhos)
    Public ReadOnly Property Cores_Selecionadas As New List(Of Cores)

    Public Sub Busca_Tamanhos_Disponiveis()
        Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
            Tamanhos_Disponiveis = Contexto.Set(Of Tamanhos)().AsNoTracking().OrderBy(Function(T) T.Codigo).ToList()
        End Using
        Envia_Propriedade_Alterada(NameOf(Tamanhos_Disponiveis))
    End Sub

    Public Sub Busca_Cores_Disponiveis()
        Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
            Cores_Disponiveis = Contexto.Set(Of Cores)().AsNoTracking().OrderBy(Function(C) C.Nome).ToList()
        End Using
        Envia_Propriedade_Alterada(NameOf(Cores_Disponiveis))
    End Sub

    ''' <summary>The branch, the period, at least one size (at most Maximo_Tamanhos) and at least one colour.</summary>
    Public Sub Validar()
        If Chave_Filtro(Detalhe_Filial) = 0 Then Throw New Campo_Obrigatorio_Branco("Filial", "O campo 'Filial' deve ser preenchido.")
        Validar_Periodo()
        If Tamanhos_Selecionados.Count = 0 Then Throw New Campo_Obrigatorio_Branco("Tamanho", "Escolha ao menos um tamanho.")
        If Tamanhos_Selecionados.Count > Maximo_Tamanhos Then
            Throw New Valor_Fora_Limites("Tamanho", 1, Maximo_Tamanhos, "Escolha no máximo " & Maximo_Tamanhos & " tamanhos.")
        End If
        If Cores_Selecionadas.Count = 0 Then Throw New Campo_Obrigatorio_Branco("Cores", "Escolha ao menos uma cor.")
    End Sub

    ''' <summary>The products of the filters.</summary>
    Public Function Monta_Query(Produtos As IQueryable(Of Prod_Serv), Fornecedores As IQueryable(Of Prod_Serv_Fornecedores)) As IQueryable(Of Prod_Serv)
        Dim Classe = Chave_Filtro(Detalhe_Classe), Subclasse = Chave_Filtro(Detalhe_Subclasse), Grupo = Chave_Filtro(Detalhe_Grupo), Familia = Chave_Filtro(Detalhe_Familia)
        Dim Fabricante = Chave_Filtro(Detalhe_Fabricante), P1 = Chave_Filtro(Detalhe_Pesquisa1), P2 = Chave_Filtro(Detalhe_Pesquisa2), P3 = Chave_Filtro(Detalhe_Pesquisa3)
        Dim Fornecedor = Chave_Filtro(Detalhe_Fornecedor)
        Return Produtos.Where(Function(P) (Classe = 0 OrElse P.Ordem_Classe = Classe) AndAlso (Subclasse = 0 OrElse P.Ordem_Subclasse = Subclasse) AndAlso
                                          (Grupo = 0 OrElse P.Ordem_Grupo = Grupo) AndAlso (Familia = 0 OrElse P.Ordem_Familia = Familia) AndAlso
                                          (Fabricante = 0 OrElse P.Ordem_Fabricante = Fabricante) AndAlso
                                          (P1 = 0 OrElse P.Ordem_Pesquisa1 = P1) AndAlso (P2 = 0 OrElse P.Ordem_Pesquisa2 = P2) AndAlso (P3 = 0 OrElse P.Ordem_Pesquisa3 = P3) AndAlso
                                          (Fornecedor = 0 OrElse Fornecedores.Any(Function(F) F.Ordem_Prod_Serv = P.Ordem AndAlso F.Ordem_Cli_For = Fornecedor)))
    End Function

    ''' <summary>
    ''' The report's table: per product and colour of its grade (Grades) among the colours chosen, a line of stock and/or
    ''' of sales by Tipo_Relatorio, with a column per size chosen (Tamanho_ and its Ordem, captioned with its name) and
    ''' Total. The stock counts the branch's effected items, entries in and exits out; the sales, the branch's exits
    ''' dated in the period.
    ''' </summary>
    Public Function Montar_Tabela(Produtos As IEnumerable(Of Prod_Serv), Grades As IQueryable(Of Prod_Serv_Grade),
                                  Itens As IQueryable(Of View_Movimento_Prod_Serv), Movimentos As IQueryable(Of Movimento)) As DataTable
        Dim Filial = Chave_Filtro(Detalhe_Filial)
        Dim Inicio = Data_Inicial.Value.Date, Fim = Data_Final.Value.Date.AddDays(1)
        Dim Entrada = CStr(Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Operacao.Entrada))
        Dim Saida = CStr(Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Operacao.Saida))
        Dim Ordens_Cores = Cores_Selecionadas.Select(Function(C) C.Ordem).ToList()
        Dim Ordens_Tamanhos = Tamanhos_Selecionados.Select(Function(T) T.Ordem).ToList()

        Dim Do_Periodo = (From I In Itens
                          Join M In Sem_Orcamentos(Movimentos) On I.Ordem_Movimento Equals M.Ordem
                          Where Not I.Linha_Excluida AndAlso M.Ordem_Filial = Filial AndAlso I.Ordem_Prod_Serv.HasValue AndAlso
                                Ordens_Cores.Contains(I.Ordem_Cor) AndAlso Ordens_Tamanhos.Contains(I.Ordem_Tamanho)
                          Select Produto = I.Ordem_Prod_Serv.Value, I.Ordem_Cor, I.Ordem_Tamanho, I.Quantidade, I.Estoque_Efetivado,
                                 M.Entrada_Saida, M.Apagado, M.Data).ToList()
        Dim Estoque = Do_Periodo.Where(Function(X) X.Estoque_Efetivado <> 0).
            ToLookup(Function(X) Tuple.Create(X.Produto, X.Ordem_Cor, X.Ordem_Tamanho), Function(X) If(X.Entrada_Saida = Entrada, X.Estoque_Efetivado, -X.Estoque_Efetivado))
        Dim Vendas = Do_Periodo.Where(Function(X) X.Entrada_Saida = Saida AndAlso Not X.Apagado AndAlso X.Data >= Inicio AndAlso X.Data < Fim).
            ToLookup(Function(X) Tuple.Create(X.Produto, X.Ordem_Cor, X.Ordem_Tamanho), Function(X) X.Quantidade)

        Dim Tabela As New DataTable("Estoque_Vendas_Grade")
        Tabela.Columns.Add("Codigo", GetType(String))
        Tabela.Columns.Add("Produto", GetType(String))
        Tabela.Columns.Add("Cor", GetType(String))
        Tabela.Columns.Add("Tipo", GetType(String))
        For Each T In Tamanhos_Selecionados
            Tabela.Columns.Add("Tamanho_" & T.Ordem, GetType(Decimal)).Caption = T.Nome
        Next
        Tabela.Columns.Add("Total", GetType(Decimal))

        Dim Ordens_Produtos = Produtos.ToDictionary(Function(P) P.Ordem)
        Dim Nomes_Cores = Cores_Selecionadas.ToDictionary(Function(C) C.Ordem, Function(C) C.Nome)
        Dim Linhas = Grades.Where(Function(G) G.Ordem_Prod_Serv.HasValue AndAlso Ordens_Cores.Contains(G.Ordem_Cor)).
            Select(Function(G) New With {G.Ordem_Prod_Serv, G.Ordem_Cor}).ToList().
            Where(Function(G) Ordens_Produtos.ContainsKey(G.Ordem_Prod_Serv.Value)).
            Select(Function(G) Tuple.Create(Ordens_Produtos(G.Ordem_Prod_Serv.Value), G.Ordem_Cor)).Distinct().
            OrderBy(Function(L) If(Ordem = "Código", L.Item1.Codigo, L.Item1.Nome)).ThenBy(Function(L) Nomes_Cores(L.Item2)).ToList()
        For Each L In Linhas
            If Tipo_Relatorio <> Tipos_Relatorio.Vendas Then Adicionar_Linha(Tabela, L.Item1, L.Item2, Nomes_Cores(L.Item2), Linha_Estoque, Estoque)
            If Tipo_Relatorio <> Tipos_Relatorio.Estoque Then Adicionar_Linha(Tabela, L.Item1, L.Item2, Nomes_Cores(L.Item2), Linha_Vendas, Vendas)
        Next
        Return Tabela
    End Function

    Private Sub Adicionar_Linha(Tabela As DataTable, Produto As Prod_Serv, Ordem_Cor As Integer, Cor As String, Tipo As String,
                                Quantidades As ILookup(Of Tuple(Of Integer, Integer, Integer), Decimal))
        Dim Linha = Tabela.NewRow()
        Dim Codigo = If(Utilizar_Outro_Tipo_Codigo_Produto, Classe_Inventario_Relatorio.Codigo_Fornecedor_Ou_Proprio(Produto, Tipo_Codigo_Trocar), Produto.Codigo)
        Linha("Codigo") = Codigo
        Linha("Produto") = Codigo & " - " & Produto.Nome
        Linha("Cor") = Cor
        Linha("Tipo") = Tipo
        Dim Total = 0D
        For Each T In Tamanhos_Selecionados
            Dim Quantidade = Quantidades(Tuple.Create(Produto.Ordem, Ordem_Cor, T.Ordem)).Sum()
            Linha("Tamanho_" & T.Ordem) = Quantidade
            Total += Quantidade
        Next
        Linha("Total") = Total
        If Nao_Imprimir_Maior_Zero AndAlso Total > 0 Then Exit Sub
        Tabela.Rows.Add(Linha)
    End Sub

    ''' <summary>Checks the choices and reads the report's table away from the screen's thread.</summary>
    Public Function Busca_Dados_Impressao() As Task(Of DataTable)
        Validar()
        Return Task.Run(
            Function()
                Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
                    Dim Produtos = Monta_Query(Contexto.Set(Of Prod_Serv)().AsNoTracking(), Contexto.Set(Of Prod_Serv_Fornecedores)().AsNoTracking()).ToList()
                    Return Montar_Tabela(Produtos, Contexto.Set(Of Prod_Serv_Grade)().AsNoTracking(),
                                         Contexto.Set(Of View_Movimento_Prod_Serv)().AsNoTracking(), Contexto.Set(Of Movimento)().AsNoTracking())
                End Using
            End Function)
    End Function

    ''' <summary>Reads the table and prints it: per product its colours, a column per size and the total.</summary>
    Public Async Function Imprimir() As Task
        Dim Tabela = Await Busca_Dados_Impressao()
        Dim Layout As New Modelo_Relatorio("Estoque e Vendas por Grade")
        Layout.Paisagem = True
        Layout.Campo_Grupo = "Produto"
        Layout.Coluna("Cor", "Cor")
        Dim Somar = Tipo_Relatorio <> Tipos_Relatorio.Estoque_E_Vendas
        If Not Somar Then Layout.Coluna("Tipo", "")
        For Each T In Tamanhos_Selecionados
            Layout.Coluna("Tamanho_" & T.Ordem, T.Nome, "#,##0.###", Somar)
        Next
        Layout.Coluna("Total", "Total", "#,##0.###", Somar)
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Layout.Cabecalho.Add(New Campo_Relatorio("Período") With {.Text = Data_Inicial.Value.ToString("dd/MM/yyyy") & " a " & Data_Final.Value.ToString("dd/MM/yyyy")})
        Layout.Filtro("Tipo", Ex_Enumeradores.Ler_Nome(Tipo_Relatorio))
        Layout.Filtro("Filial", Detalhe_Filial.Valor_Detalhe)
        Layout.Filtro("Fornecedor", Detalhe_Fornecedor.Valor_Detalhe)
        Layout.Filtro("Fabricante", Detalhe_Fabricante.Valor_Detalhe)
        Layout.Filtro("Classe", Detalhe_Classe.Valor_Detalhe)
        Layout.Filtro("Subclasse", Detalhe_Subclasse.Valor_Detalhe)
        Layout.Filtro("Grupo", Detalhe_Grupo.Valor_Detalhe)
        Layout.Filtro("Família", Detalhe_Familia.Valor_Detalhe)
        Layout.Filtro(Pesquisa1, Detalhe_Pesquisa1.Valor_Detalhe)
        Layout.Filtro(Pesquisa2, Detalhe_Pesquisa2.Valor_Detalhe)
        Layout.Filtro(Pesquisa3, Detalhe_Pesquisa3.Valor_Detalhe)
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        Relatorio.Abrir(Tabela.Rows, Layout)
    End Function

End Class
