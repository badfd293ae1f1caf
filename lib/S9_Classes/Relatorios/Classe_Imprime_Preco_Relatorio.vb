Imports System.Collections.ObjectModel
Imports System.Data.Entity
Imports System.Linq.Expressions
Imports System.Windows
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' The price lists: layouts saved by name (Configuracao_Imprimir_Precos) with their paper, the space between
''' their columns and the columns they print in order (Lista_Tela_Selecionados): fields of the product (Campos_Basicos,
''' Campos_Avancados) and the prices of up to five price tables (Lista_Tabelas). Gera_Query_Precos reads the products
''' of the filters (Detalhe_* and the options) with their prices in those tables and prints them through the report
''' preview. Gera_Arquivo_Balanca_* write, for the products of the same filters sold by weight, the item file of the
''' checkout scales (Filizola / Urano or Toledo) with their price in the one price table chosen.
''' </summary>
Public Class Classe_Imprime_Preco_Relatorio
    Inherits S9Classe_Dados(Of Configuracao_Imprimir_Precos)
    Implements IClasse_Dados_Busca_Simples

    ''' <summary>The most price tables a list prints (Preco1 to Preco5 of its rows).</summary>
    Public Const Maximo_Tabelas As Integer = 5

    Private _Texto_Pesquisa As String = ""

    Public Sub New()
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

#Region "Filtros"
    Public ReadOnly Property Detalhe_Classe As New Detalhes_Sub_Tabela(Of Classes)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Subclasse As New Detalhes_Sub_Tabela(Of Subclasses)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Grupo As New Detalhes_Sub_Tabela(Of Grupos)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Familia As New Detalhes_Sub_Tabela(Of Familias)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Fabricante As New Detalhes_Sub_Tabela(Of Fabricantes)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Pesquisa1 As New Detalhes_Sub_Tabela(Of S9_Classe_Dados.Pesquisa1)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Pesquisa2 As New Detalhes_Sub_Tabela(Of S9_Classe_Dados.Pesquisa2)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Pesquisa3 As New Detalhes_Sub_Tabela(Of S9_Classe_Dados.Pesquisa3)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    ''' <summary>The supplier: the products registered with it.</summary>
    Public ReadOnly Property Detalhe_Cliente As New Detalhes_Sub_Tabela(Of Cli_For)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

    ''' <summary>The names the installation gives the three product searches.</summary>
    Public ReadOnly Property Pesquisa1 As String = Ambiente.Configuracao_Produto.PESQUISA_1
    Public ReadOnly Property Pesquisa2 As String = Ambiente.Configuracao_Produto.PESQUISA_2
    Public ReadOnly Property Pesquisa3 As String = Ambiente.Configuracao_Produto.PESQUISA_3

    Public Property Imprimir_Inativos As Boolean
    ''' <summary>Leaves out the products with no price in any of the tables printed.</summary>
    Public Property Nao_Imprimir_Prod_Preco_Zero As Boolean
    ''' <summary>Only the products with stock in the current branch.</summary>
    Public Property Imprimir_Somente_Com_Estoque As Boolean
    ''' <summary>Only the products registered from Data_A_Partir on.</summary>
    Public Property Imprimir_Prod_A_Partir As Boolean
    Public Property Data_A_Partir As Date? = Today
#End Region

#Region "Colunas"
    Public ReadOnly Property Campos_Impressao As New Campos_Impressao_Preco

    Public ReadOnly Property Campos_Basicos As New ObservableCollection(Of Campos_Config_Preco_Selecao) From {
        Novo_Campo("Codigo", "Código", "Básico", 2.5D), Novo_Campo("Nome", "Nome", "Básico", 8D), Novo_Campo("Apelido", "Apelido", "Básico", 4D)}

    Public ReadOnly Property Campos_Avancados As New ObservableCollection(Of Campos_Config_Preco_Selecao) From {
        Novo_Campo("Classe", "Classe", "Avançado", 4D), Novo_Campo("Subclasse", "Subclasse", "Avançado", 4D), Novo_Campo("Grupo", "Grupo", "Avançado", 4D),
        Novo_Campo("Familia", "Família", "Avançado", 4D), Novo_Campo("Fabricante", "Fabricante", "Avançado", 4D)}

    ''' <summary>The price tables chosen to print.</summary>
    Public ReadOnly Property Lista_Tabelas As New ObservableCollection(Of Campos_Config_Preco_Selecao)

    ''' <summary>The columns printed, in their order.</summary>
    Public ReadOnly Property Lista_Tela_Selecionados As New ObservableCollection(Of Campos_Config_Preco_Selecao)

    Private _Ocorreu_Alteracao As Boolean
    ''' <summary>The columns changed since the layout was read or written.</summary>
    Public Property Ocorreu_Alteracao As Boolean
        Get
            Return _Ocorreu_Alteracao
        End Get
        Set(value As Boolean)
            SetProperty(_Ocorreu_Alteracao, value)
        End Set
    End Property

    Private Shared Function Novo_Campo(Campo As String, Nome As String, Grupo As String, Largura As Decimal, Optional Ordem_Tabela As Integer = 0) As Campos_Config_Preco_Selecao
        Return New Campos_Config_Preco_Selecao With {.Campo = Campo, .Nome_Campo = Nome, .Descritivo_Pai = Grupo, .Largura = Largura, .Ordem_Tabela_Precos = Ordem_Tabela}
    End Function

    Private Function Campos() As IEnumerable(Of Campos_Config_Preco_Selecao)
        Return Campos_Basicos.Concat(Campos_Avancados)
    End Function

    ''' <summary>Marks (or unmarks) every field of the product.</summary>
    Public Sub Marcar_Desmarcar_Todos(Marcar As Boolean)
        For Each Campo In Campos()
            Campo.Selecionado = Marcar
        Next
    End Sub

    ''' <summary>Adds a price table to print; the refusal as text ("" when added).</summary>
    Public Function Adiciona_Tabela(Ordem As Integer, Nome As String) As String
        If Lista_Tabelas.Any(Function(T) T.Ordem_Tabela_Precos = Ordem) Then Return "A tabela '" & Nome & "' já foi adicionada."
        If Lista_Tabelas.Count >= Maximo_Tabelas Then Return "A tabela '" & Nome & "' não foi adicionada: podem ser impressas até " & Maximo_Tabelas & " tabelas de preço."
        Lista_Tabelas.Add(Novo_Campo("", Nome, "Tabela de Preço", 2.5D, Ordem))
        Return ""
    End Function

    ''' <summary>Takes a price table out of those to print; the refusal as text ("" when taken out).</summary>
    Public Function Remove_Tabela(Ordem As Integer) As String
        Dim Tabela = Lista_Tabelas.FirstOrDefault(Function(T) T.Ordem_Tabela_Precos = Ordem)
        If Tabela Is Nothing Then Return "A tabela não está entre as tabelas a imprimir."
        Lista_Tabelas.Remove(Tabela)
        Return ""
    End Function

    ''' <summary>The columns printed lose the price tables taken out.</summary>
    Public Sub Atualiza_Listas()
        For Each Tabela In Lista_Tela_Selecionados.Where(Function(C) C.Ordem_Tabela_Precos > 0 AndAlso Not Lista_Tabelas.Contains(C)).ToList()
            Lista_Tela_Selecionados.Remove(Tabela)
            Ocorreu_Alteracao = True
        Next
        Reorganiza_Posicao_Itens()
    End Sub

    ''' <summary>
    ''' The columns printed become the fields marked and the price tables chosen: those already printed keep their
    ''' place, the new ones go to the end.
    ''' </summary>
    Public Sub Adiciona_Campos()
        Dim Marcados = Campos().Where(Function(C) C.Selecionado).Concat(Lista_Tabelas).ToList()
        For Each Item In Lista_Tela_Selecionados.Where(Function(C) Not Marcados.Contains(C)).ToList()
            Lista_Tela_Selecionados.Remove(Item)
        Next
        For Each Item In Marcados.Where(Function(C) Not Lista_Tela_Selecionados.Contains(C)).ToList()
            Lista_Tela_Selecionados.Add(Item)
        Next
        If Reorganiza_Posicao_Itens() Then Ocorreu_Alteracao = True
    End Sub

    ''' <summary>Takes columns out of those printed (a field is unmarked, a price table leaves the tables chosen).</summary>
    Public Sub Remove_Item_Selecao(Itens As List(Of Campos_Config_Preco_Selecao))
        For Each Item In Itens
            Item.Selecionado = False
            Lista_Tabelas.Remove(Item)
            Lista_Tela_Selecionados.Remove(Item)
        Next
        Ocorreu_Alteracao = True
        Reorganiza_Posicao_Itens()
    End Sub

    ''' <summary>Numbers the columns in their order; True when a column changed place.</summary>
    Public Function Reorganiza_Posicao_Itens() As Boolean
        Dim Mudou = False
        For i = 0 To Lista_Tela_Selecionados.Count - 1
            If Lista_Tela_Selecionados(i).Posicao <> i + 1 Then
                Lista_Tela_Selecionados(i).Posicao = i + 1
                Mudou = True
            End If
        Next
        Verifica_Tamanho_Limite_Campos()
        Return Mudou
    End Function

    ''' <summary>
    ''' Marks the columns that, with the space between them, pass the width of the paper chosen; True when all fit.
    ''' </summary>
    Public Function Verifica_Tamanho_Limite_Campos() As Boolean
        Dim Limite = If(Campos_Impressao.Formato_Selecionado, Campos_Impressao.Formatos_Disponiveis(0)).Largura
        Dim Ocupado = 0D
        For i = 0 To Lista_Tela_Selecionados.Count - 1
            Ocupado += Lista_Tela_Selecionados(i).Largura + If(i > 0, Campos_Impressao.Espaco_Entre_Linhas, 0D)
            Lista_Tela_Selecionados(i).Apresentar_Erro_Numero_Caracteres = Ocupado > Limite
        Next
        Return Ocupado <= Limite
    End Function
#End Region

#Region "Configuração"
    ''' <summary>Searches the layouts whose name holds the text, by name.</summary>
    Public Overloads Sub Pesquisar(Texto As String) Implements IClasse_Dados_Busca_Simples.Pesquisar
        _Texto_Pesquisa = If(Texto, "").Trim()
        MyBase.Pesquisar()
    End Sub

    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Dim Texto = _Texto_Pesquisa
        Return Contexto_Pesquisa.Set(Of Configuracao_Imprimir_Precos)().Where(Function(C) Texto = "" OrElse C.Nome.Contains(Texto)).OrderBy(Function(C) C.Nome)
    End Function

    ''' <summary>True when another layout already has this name.</summary>
    Public Function Ja_Existe_Nome(Nome As String) As Boolean
        Dim Atual = If(Linha Is Nothing, 0, Linha.Ordem)
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Caminho_ArqID)
            Return Contexto.Set(Of Configuracao_Imprimir_Precos)().Any(Function(C) C.Nome = Nome AndAlso C.Ordem <> Atual)
        End Using
    End Function

    Public Overrides Sub Nova_Linha()
        MyBase.Nova_Linha()
        Linha.Formato_Papel = Campos_Impressao.Formatos_Disponiveis(0).Tamanho_Nome
        Carregar_Campos()
    End Sub

    ''' <summary>Reads a layout with its columns.</summary>
    Public Overrides Function Acha1(Condicao As Expression(Of Func(Of Configuracao_Imprimir_Precos, Boolean)), Optional Incluir As String() = Nothing, Optional Novo_Contexto As Boolean = False) As Boolean
        Dim Achou = MyBase.Acha1(Condicao, If(Incluir, {"NView_Campos_Imprimir_Preco"}), Novo_Contexto)
        If Achou Then Carregar_Campos()
        Return Achou
    End Function

    ''' <summary>The paper, space and columns of the layout read become those of the screen.</summary>
    Private Sub Carregar_Campos()
        Campos_Impressao.Formato_Selecionado = Campos_Impressao.Formato(Linha.Formato_Papel)
        Campos_Impressao.Espaco_Entre_Linhas = Linha.Espaco_Entre_Colunas
        Marcar_Desmarcar_Todos(False)
        Lista_Tabelas.Clear()
        Lista_Tela_Selecionados.Clear()
        For Each Gravado In Linha.NView_Campos_Imprimir_Preco.OrderBy(Function(G) G.Posicao)
            Dim Item As Campos_Config_Preco_Selecao
            If Gravado.Ordem_Tabela_Precos > 0 Then
                Item = Novo_Campo("", Gravado.Nome, "Tabela de Preço", Gravado.Largura, Gravado.Ordem_Tabela_Precos)
                Lista_Tabelas.Add(Item)
            Else
                Item = Campos().FirstOrDefault(Function(C) C.Campo = Gravado.Campo)
                If Item Is Nothing Then Continue For
                Item.Selecionado = True
                Item.Largura = Gravado.Largura
            End If
            Lista_Tela_Selecionados.Add(Item)
        Next
        Reorganiza_Posicao_Itens()
        Ocorreu_Alteracao = False
    End Sub

    ''' <summary>
    ''' Writes the layout with its paper, space and columns: it needs a name and a column, and its columns must fit the
    ''' width of the paper.
    ''' </summary>
    Public Overrides Sub Gravar_Linha()
        If String.IsNullOrWhiteSpace(Linha.Nome) Then Throw New Campo_Obrigatorio_Branco("Nome Configuracao", "O campo 'Nome Configuração' deve ser preenchido.")
        If Lista_Tela_Selecionados.Count = 0 Then Throw New Campo_Obrigatorio_Branco("Campos", "Adicione ao menos uma coluna para imprimir.")
        If Not Verifica_Tamanho_Limite_Campos() Then
            Throw New Campo_Obrigatorio_Branco("Espaco Entre Colunas", "As colunas, com o espaço entre elas, passam da largura do papel: diminua o espaço entre as colunas ou retire colunas.")
        End If

        Linha.Formato_Papel = If(Campos_Impressao.Formato_Selecionado, Campos_Impressao.Formatos_Disponiveis(0)).Tamanho_Nome
        Linha.Espaco_Entre_Colunas = Campos_Impressao.Espaco_Entre_Linhas
        For Each Antigo In Linha.NView_Campos_Imprimir_Preco.ToList()
            Contexto_Linha.Alterar_Situacao_Objeto(Antigo, EntityState.Deleted)
        Next
        For Each Item In Lista_Tela_Selecionados
            Linha.NView_Campos_Imprimir_Preco.Add(New Campos_Imprimir_Preco With {.Posicao = Item.Posicao, .Campo = Item.Campo, .Ordem_Tabela_Precos = Item.Ordem_Tabela_Precos,
                                                                                  .Nome = Item.Nome_Campo, .Largura = Item.Largura})
        Next
        MyBase.Gravar_Linha()
        Ocorreu_Alteracao = False
    End Sub
#End Region

#Region "Impressão"
    ''' <summary>
    ''' Reads the products of the filters with their prices in the price tables printed and, in the program, opens their
    ''' list in the report preview with the columns in their order.
    ''' </summary>
    Public Function Gera_Query_Precos() As List(Of Retorno_View_Tabelas_Preco_Produtos_Relatorio_Cyvovia)
        If Lista_Tela_Selecionados.Count = 0 Then Throw New Campo_Obrigatorio_Branco("Campos", "Adicione ao menos uma coluna para imprimir.")
        Dim Tabelas = Lista_Tela_Selecionados.Where(Function(C) C.Ordem_Tabela_Precos > 0).Select(Function(C) C.Ordem_Tabela_Precos).ToList()
        Dim Linhas As List(Of Retorno_View_Tabelas_Preco_Produtos_Relatorio_Cyvovia)
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Caminho_ArqID)
            Dim Produtos = Produtos_Filtro(Contexto)
            Dim Ordens = Produtos.Select(Function(P) P.Ordem)
            Dim Precos = Contexto.Set(Of Prod_Serv_Precos)().AsNoTracking().Where(Function(T) Tabelas.Contains(T.Ordem_Tabela_Preco) AndAlso Ordens.Contains(T.Ordem_Prod_Serv)).ToList()
            Dim Nomes As New Dictionary(Of String, Dictionary(Of Integer, String)) From {
                {"Classe", Contexto.Set(Of Classes)().AsNoTracking().ToDictionary(Function(C) C.Ordem, Function(C) C.Nome)},
                {"Subclasse", Contexto.Set(Of Subclasses)().AsNoTracking().ToDictionary(Function(C) C.Ordem, Function(C) C.Nome)},
                {"Grupo", Contexto.Set(Of Grupos)().AsNoTracking().ToDictionary(Function(C) C.Ordem, Function(C) C.Nome)},
                {"Familia", Contexto.Set(Of Familias)().AsNoTracking().ToDictionary(Function(C) C.Ordem, Function(C) C.Nome)},
                {"Fabricante", Contexto.Set(Of Fabricantes)().AsNoTracking().ToDictionary(Function(C) C.Ordem, Function(C) C.Nome)}}
            Linhas = Monta_Linhas(Produtos.ToList(), Precos, Tabelas, Nao_Imprimir_Prod_Preco_Zero,
                                  Function(Tipo, Ordem) If(Nomes(Tipo).ContainsKey(Ordem), Nomes(Tipo)(Ordem), ""))
        End Using
        If Application.Current IsNot Nothing Then Application.Current.Dispatcher.Invoke(Sub() Abrir_Relatorio(Linhas))
        Return Linhas
    End Function

    ''' <summary>
    ''' The products of the filters: those marked not to go in price tables are left out, the inactive ones unless asked,
    ''' and, when asked, those registered before Data_A_Partir.
    ''' </summary>
    Private Function Produtos_Filtro(Contexto As S9DbContext) As IQueryable(Of Prod_Serv)
        Dim Filial = Ambiente.Filial_Atual.Instancia
        Dim Filtro As New Classe_Alteracao_Preco_Filtro With {
            .Ordem_Classe = Chave_Filtro(Detalhe_Classe), .Ordem_Subclasse = Chave_Filtro(Detalhe_Subclasse), .Ordem_Grupo = Chave_Filtro(Detalhe_Grupo),
            .Ordem_Familia = Chave_Filtro(Detalhe_Familia), .Ordem_Fabricante = Chave_Filtro(Detalhe_Fabricante), .Ordem_Pesquisa1 = Chave_Filtro(Detalhe_Pesquisa1),
            .Ordem_Pesquisa2 = Chave_Filtro(Detalhe_Pesquisa2), .Ordem_Pesquisa3 = Chave_Filtro(Detalhe_Pesquisa3), .Ordem_Fornecedor = Chave_Filtro(Detalhe_Cliente),
            .Nao_Mostrar_Inativos = Not Imprimir_Inativos, .Estoque = Imprimir_Somente_Com_Estoque, .Ordem_Filial = If(Filial Is Nothing, 0, Filial.Ordem)}
        Dim Produtos = Filtro.Aplicar(Contexto).Where(Function(P) Not P.Nao_Incluir_Tabela)
        If Imprimir_Prod_A_Partir AndAlso Data_A_Partir.HasValue Then
            Dim Desde = Data_A_Partir.Value.Date
            Produtos = Produtos.Where(Function(P) P.Data_Cadastro.HasValue AndAlso P.Data_Cadastro.Value >= Desde)
        End If
        Return Produtos
    End Function

    ''' <summary>
    ''' The rows of the list: each product with its prices in Tabelas, in that order (0 where it has none), and the names
    ''' of its classification (Nome gives the name of a "Classe", "Subclasse", "Grupo", "Familia" or "Fabricante" by its
    ''' key). With Nao_Imprimir_Preco_Zero the products with no price in any of the tables are left out.
    ''' </summary>
    Public Shared Function Monta_Linhas(Produtos As IEnumerable(Of Prod_Serv), Precos As IEnumerable(Of Prod_Serv_Precos), Tabelas As IList(Of Integer),
                                        Nao_Imprimir_Preco_Zero As Boolean, Optional Nome As Func(Of String, Integer, String) = Nothing) As List(Of Retorno_View_Tabelas_Preco_Produtos_Relatorio_Cyvovia)
        Dim Nomear = If(Nome, Function(Tipo As String, Ordem As Integer) "")
        Dim Preco_De = Precos.GroupBy(Function(T) Tuple.Create(T.Ordem_Prod_Serv, T.Ordem_Tabela_Preco)).ToDictionary(Function(G) G.Key, Function(G) G.First().Preco)
        Dim Linhas As New List(Of Retorno_View_Tabelas_Preco_Produtos_Relatorio_Cyvovia)
        For Each P In Produtos
            Dim Produto = P.Ordem
            Dim Valores = Tabelas.Select(Function(T) If(Preco_De.ContainsKey(Tuple.Create(Produto, T)), Preco_De(Tuple.Create(Produto, T)), 0D)).ToList()
            If Nao_Imprimir_Preco_Zero AndAlso Valores.Count > 0 AndAlso Valores.All(Function(V) V = 0D) Then Continue For
            Valores.AddRange(Enumerable.Repeat(0D, Maximo_Tabelas))
            Linhas.Add(New Retorno_View_Tabelas_Preco_Produtos_Relatorio_Cyvovia With {
                       .Ordem = P.Ordem, .Codigo = P.Codigo, .Nome = P.Nome, .Apelido = P.Apelido,
                       .Classe = Nomear("Classe", P.Ordem_Classe), .Subclasse = Nomear("Subclasse", P.Ordem_Subclasse), .Grupo = Nomear("Grupo", P.Ordem_Grupo),
                       .Familia = Nomear("Familia", P.Ordem_Familia), .Fabricante = Nomear("Fabricante", P.Ordem_Fabricante),
                       .Preco1 = Valores(0), .Preco2 = Valores(1), .Preco3 = Valores(2), .Preco4 = Valores(3), .Preco5 = Valores(4)})
        Next
        Return Linhas
    End Function

    ''' <summary>The layout of the list: the columns printed in their order (a price table by its name), on the paper chosen.</summary>
    Public Function Modelo() As Modelo_Relatorio
        Dim Titulo = If(Linha Is Nothing OrElse String.IsNullOrWhiteSpace(Linha.Nome), "Lista de Preços", Linha.Nome)
        Dim Layout As New Modelo_Relatorio(Titulo) With {.Paisagem = If(Campos_Impressao.Formato_Selecionado, Campos_Impressao.Formatos_Disponiveis(0)).Paisagem}
        Dim Tabela = 0
        For Each Item In Lista_Tela_Selecionados
            If Item.Ordem_Tabela_Precos > 0 Then
                Tabela += 1
                Layout.Coluna("Preco" & Tabela, Item.Nome_Campo, "N2")
            Else
                Layout.Coluna(Item.Campo, Item.Nome_Campo)
            End If
        Next
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Layout.Filtro("Classe", Detalhe_Classe.Valor_Detalhe)
        Layout.Filtro("Subclasse", Detalhe_Subclasse.Valor_Detalhe)
        Layout.Filtro("Grupo", Detalhe_Grupo.Valor_Detalhe)
        Layout.Filtro("Família", Detalhe_Familia.Valor_Detalhe)
        Layout.Filtro("Fabricante", Detalhe_Fabricante.Valor_Detalhe)
        Layout.Filtro("Fornecedor", Detalhe_Cliente.Valor_Detalhe)
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        Return Layout
    End Function

    Public Sub Abrir_Relatorio(Linhas As IEnumerable)
        Relatorio.Abrir(Linhas, Modelo())
    End Sub

    ''' <summary>The file CADTXT.TXT for the Filizola and Urano scales (see Monta_Linhas_Balanca).</summary>
    Public Sub Gera_Arquivo_Balanca_Filizola_Urano()
        Gera_Arquivo_Balanca("CADTXT.TXT", False)
    End Sub

    ''' <summary>The file TXITENS.TXT for the Toledo scales (see Monta_Linhas_Balanca).</summary>
    Public Sub Gera_Arquivo_Balanca_Toledo()
        Gera_Arquivo_Balanca("TXITENS.TXT", True)
    End Sub

    ''' <summary>
    ''' Writes the scale's item file in the program's folder (Sistema.StartUpPath, made when missing) for the products of the filters sold by weight, with
    ''' their price in the one price table chosen; the products that could not go in it are then given as the error.
    ''' </summary>
    Private Sub Gera_Arquivo_Balanca(Arquivo As String, Toledo As Boolean)
        Dim Tabelas = Lista_Tela_Selecionados.Where(Function(C) C.Ordem_Tabela_Precos > 0).Select(Function(C) C.Ordem_Tabela_Precos).ToList()
        If Tabelas.Count <> 1 Then Throw New Campo_Obrigatorio_Branco("Tabela de Preço", "Somente uma tabela de preços deve ser adicionada para gerar o arquivo para balanças.")
        Dim Tabela = Tabelas(0)
        Dim Erros As New List(Of String)
        Dim Linhas As List(Of String)
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Caminho_ArqID)
            Dim Produtos = Produtos_Filtro(Contexto).Where(Function(P) P.Vendido_Por_Peso)
            Dim Ordens = Produtos.Select(Function(P) P.Ordem)
            Dim Precos = Contexto.Set(Of Prod_Serv_Precos)().AsNoTracking().Where(Function(T) T.Ordem_Tabela_Preco = Tabela AndAlso Ordens.Contains(T.Ordem_Prod_Serv)).ToList()
            Linhas = Monta_Linhas_Balanca(Produtos.ToList(), Precos, Tabela, Toledo, Nao_Imprimir_Prod_Preco_Zero, Erros)
        End Using
        IO.Directory.CreateDirectory(Ambiente.Sistema.StartUpPath)
        IO.File.WriteAllLines(IO.Path.Combine(Ambiente.Sistema.StartUpPath, Arquivo), Linhas, Text.Encoding.GetEncoding(1252))
        If Erros.Count > 0 Then Throw New Exception(String.Join(vbNewLine, Erros))
    End Sub

    ''' <summary>
    ''' The lines of a scale's item file, one for each product sold by weight with its price in Tabela (Monta_Linhas):
    ''' Filizola / Urano (CADTXT.TXT): code (6 digits), "P" (by weight), description (22), price in cents (7), validity
    ''' in days (3, "000"); Toledo (TXITENS.TXT): department "01", type "0" (by weight), code (6), price in cents (6),
    ''' validity (3, "000"), description (25). A product whose code is not a number of up to 6 digits, or whose price
    ''' does not fit its field, is left out and named in Erros.
    ''' </summary>
    Public Shared Function Monta_Linhas_Balanca(Produtos As IEnumerable(Of Prod_Serv), Precos As IEnumerable(Of Prod_Serv_Precos), Tabela As Integer, Toledo As Boolean,
                                                Nao_Imprimir_Preco_Zero As Boolean, Erros As List(Of String)) As List(Of String)
        Dim Linhas As New List(Of String)
        For Each P In Monta_Linhas(Produtos.Where(Function(X) X.Vendido_Por_Peso), Precos, {Tabela}, Nao_Imprimir_Preco_Zero)
            Dim Codigo = If(P.Codigo, "").Trim()
            Dim Centavos = CLng(Math.Round(P.Preco1 * 100D))
            Dim Descricao = If(P.Nome, "").PadRight(25)
            If Not Text.RegularExpressions.Regex.IsMatch(Codigo, "^[0-9]{1,6}$") Then
                Erros.Add("Produto '" & Codigo & " - " & P.Nome & "' fora do arquivo: o código para a balança deve ser um número de até 6 dígitos.")
            ElseIf Centavos < 0 OrElse Centavos > If(Toledo, 999999L, 9999999L) Then
                Erros.Add("Produto '" & Codigo & " - " & P.Nome & "' fora do arquivo: o preço não cabe no arquivo da balança.")
            ElseIf Toledo Then
                Linhas.Add("010" & Codigo.PadLeft(6, "0"c) & Centavos.ToString("D6") & "000" & Descricao.Substring(0, 25))
            Else
                Linhas.Add(Codigo.PadLeft(6, "0"c) & "P" & Descricao.Substring(0, 22) & Centavos.ToString("D7") & "000")
            End If
        Next
        Return Linhas
    End Function
#End Region

End Class
