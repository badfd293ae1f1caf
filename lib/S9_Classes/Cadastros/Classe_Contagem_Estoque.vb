Imports S9_Ambiente
Imports S9_Ambiente.Enumerador
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' The stock counts of the branch (Tela_Contagem_Estoque, Contagem_Estoque): starting one (Gravar) lists the products of
''' its kind and classification with the stock each had then (Classe_ProdServ_Estoque's rule: effected entries less
''' exits); the quantities counted are typed into its items (Controlador_Contagem_Produtos); Acertar_Estoque writes the
''' differences as movements of the branch, as the initial stock is written, and concludes the count.
''' </summary>
Public Class Classe_Contagem_Estoque
    Inherits S9Classe_Dados(Of Contagem_Estoque)
    Implements IClasse_Dados_Busca_Simples

    ''' <summary>Which items not typed Colocar_Zero_Para_Nao_Digitados counts as 0.</summary>
    Public Enum Enum_Tipo_Zerar_Estoque
        Todos
        Series
        Lote
        Filtrados
    End Enum

    Private _Texto_Pesquisa As String = ""

    Public Sub New()
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    Public ReadOnly Property Detalhe_Classe As New Detalhes_Sub_Tabela(Of Classes)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Subclasse As New Detalhes_Sub_Tabela(Of Subclasses)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Grupo As New Detalhes_Sub_Tabela(Of Grupos)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Familia As New Detalhes_Sub_Tabela(Of Familias)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Fabricante As New Detalhes_Sub_Tabela(Of Fabricantes)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Pesquisa1 As New Detalhes_Sub_Tabela(Of Pesquisa1)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Pesquisa2 As New Detalhes_Sub_Tabela(Of Pesquisa2)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Pesquisa3 As New Detalhes_Sub_Tabela(Of Pesquisa3)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Localizacao As New Detalhes_Sub_Tabela(Of Localizacoes)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Fornecedor As New Detalhes_Sub_Tabela(Of Cli_For)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

    Private _Controlador_Permissoes As Classe_Contagem_Estoque_Permissoes
    Public ReadOnly Property Controlador_Permissoes As Classe_Contagem_Estoque_Permissoes
        Get
            If _Controlador_Permissoes Is Nothing Then _Controlador_Permissoes = New Classe_Contagem_Estoque_Permissoes(Ambiente.Usuario_Atual.Instancia.Ordem)
            Return _Controlador_Permissoes
        End Get
    End Property

    Private _Controlador_Configuracao As Classe_Contagem_Estoque_Configuracoes
    Public ReadOnly Property Controlador_Configuracao As Classe_Contagem_Estoque_Configuracoes
        Get
            If _Controlador_Configuracao Is Nothing Then _Controlador_Configuracao = New Classe_Contagem_Estoque_Configuracoes
            Return _Controlador_Configuracao
        End Get
    End Property

    Private _Controlador_Filtro As Classe_Configuracoes_Filtros_Contagem_Estoque
    ''' <summary>The filters of the counts search (the search panel's), read when first asked.</summary>
    Public ReadOnly Property Controlador_Filtro As Classe_Configuracoes_Filtros_Contagem_Estoque
        Get
            If _Controlador_Filtro Is Nothing Then _Controlador_Filtro = New Classe_Configuracoes_Filtros_Contagem_Estoque
            Return _Controlador_Filtro
        End Get
    End Property

    ''' <summary>The employee filter of the search, as the search panel binds it.</summary>
    Public ReadOnly Property Detalhe_Funcionario As Detalhes_Sub_Tabela(Of Funcionarios)
        Get
            Return Controlador_Filtro.Detalhe_Funcionario
        End Get
    End Property

    ''' <summary>The report of the count.</summary>
    Public ReadOnly Property Controlador_Relatorio As New Classe_Contagem_Estoque_Relatorio

    Private _Controlador_Contagem_Produtos As Classe_Contagem_Estoque_Produtos
    ''' <summary>The items of the current count.</summary>
    Public ReadOnly Property Controlador_Contagem_Produtos As Classe_Contagem_Estoque_Produtos
        Get
            Dim Ordem = If(Linha Is Nothing, 0, Linha.Ordem)
            If _Controlador_Contagem_Produtos Is Nothing OrElse _Controlador_Contagem_Produtos.Ordem_Contagem <> Ordem Then
                _Controlador_Contagem_Produtos = New Classe_Contagem_Estoque_Produtos(Ordem)
                If Ordem <> 0 Then _Controlador_Contagem_Produtos.Pesquisar()
            End If
            Return _Controlador_Contagem_Produtos
        End Get
    End Property

    ''' <summary>Whether the count can be typed and adjusted: started and not concluded.</summary>
    Public ReadOnly Property Permitir_Operacao As Boolean
        Get
            Return Linha IsNot Nothing AndAlso Linha.Ordem <> 0 AndAlso Linha.Situacao = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Situacao_Contagem.Iniciada))
        End Get
    End Property

    ''' <summary>
    ''' The filters of a new count (the data panel's boxes): inactive products are left out unless Incluir_Inativos, only
    ''' products of internal use with Incluir_Somente_Uso_Interno, and items by the stock they have.
    ''' </summary>
    Public Property Incluir_Inativos As Boolean
    Public Property Nao_Incluir_Estoque_Zero As Boolean
    Public Property Nao_Incluir_Estoque_Negativo As Boolean
    Public Property Incluir_Somente_Estoque_Negativo As Boolean
    Public Property Incluir_Somente_Uso_Interno As Boolean

    ''' <summary>How many items had a difference in the last Acertar_Estoque.</summary>
    Public Property Quantidade_Diferencas As Integer

#Region "Pesquisa e linha"
    ''' <summary>Lists the counts of the branch whose description holds the text or whose number it is, the newest first.</summary>
    Public Overloads Sub Pesquisar(Texto As String) Implements IClasse_Dados_Busca_Simples.Pesquisar
        _Texto_Pesquisa = If(Texto, "").Trim()
        MyBase.Pesquisar()
    End Sub

    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Dim Filial = Ordem_Filial_Atual()
        Dim Texto = _Texto_Pesquisa
        Dim Numero As Integer
        Dim E_Numero = Integer.TryParse(Texto, Numero)
        Dim Consulta = Contexto_Pesquisa.Set(Of Contagem_Estoque)().Where(Function(C) C.Ordem_Filial = Filial)
        If Texto <> "" Then Consulta = Consulta.Where(Function(C) C.Descricao.Contains(Texto) OrElse (E_Numero AndAlso C.Numero = Numero))
        Dim Funcionario = Controlador_Filtro.Funcionario_Escolhido
        If Funcionario <> 0 Then Consulta = Consulta.Where(Function(C) C.Ordem_Funcionario_Criacao = Funcionario)
        Return Consulta.OrderByDescending(Function(C) C.Numero)
    End Function

    ''' <summary>A new count of the branch, not started, of normal products, with empty classification.</summary>
    Public Overrides Sub Nova_Linha()
        MyBase.Nova_Linha()
        Linha.Ordem_Filial = Ambiente.Filial_Atual.Instancia.Ordem
        Linha.Situacao = ""
        Linha.Tipo_Produtos = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Tipos_Prod_Serv.Normal))
        For Each Detalhe In Detalhes()
            Detalhe.Inicializar()
        Next
        Envia_Propriedade_Alterada("Permitir_Operacao")
    End Sub

    Public Overrides Function Acha1(Condicao As Linq.Expressions.Expression(Of Func(Of Contagem_Estoque, Boolean)), Optional Incluir As String() = Nothing, Optional Novo_Contexto As Boolean = False) As Boolean
        If Not MyBase.Acha1(Condicao, Incluir, Novo_Contexto) Then Return False
        Dim Ordens = {Linha.Ordem_Classe, Linha.Ordem_Subclasse, Linha.Ordem_Grupo, Linha.Ordem_Familia, Linha.Ordem_Fabricante,
                      Linha.Ordem_Pesquisa1, Linha.Ordem_Pesquisa2, Linha.Ordem_Pesquisa3, Linha.Ordem_Localizacao, Linha.Ordem_Fornecedor}
        Dim Lista_Detalhes = Detalhes()
        For I = 0 To Lista_Detalhes.Count - 1
            If Ordens(I) = 0 Then Lista_Detalhes(I).Inicializar() Else Lista_Detalhes(I).Valor_Salvar = Ordens(I)
        Next
        Envia_Propriedade_Alterada("Controlador_Contagem_Produtos")
        Envia_Propriedade_Alterada("Permitir_Operacao")
        Return True
    End Function

    Private Function Detalhes() As List(Of Detalhes_Sub_Tabela)
        Return New List(Of Detalhes_Sub_Tabela) From {Detalhe_Classe, Detalhe_Subclasse, Detalhe_Grupo, Detalhe_Familia, Detalhe_Fabricante,
                                                      Detalhe_Pesquisa1, Detalhe_Pesquisa2, Detalhe_Pesquisa3, Detalhe_Localizacao, Detalhe_Fornecedor}
    End Function

    Private Shared Function Ordem_Detalhe(Detalhe As Detalhes_Sub_Tabela) As Integer
        Return If(IsNumeric(Detalhe.Valor_Salvar), CInt(Detalhe.Valor_Salvar), 0)
    End Function

    ''' <summary>Whether another count of the branch has the description.</summary>
    Public Function Busca_Descricao_Repetida(Descricao As String) As Boolean
        Dim Texto = If(Descricao, "").Trim()
        If Texto = "" Then Return False
        Dim Ordem = If(Linha Is Nothing, 0, Linha.Ordem)
        Dim Filial = Ordem_Filial_Atual()
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Return Contexto.Set(Of Contagem_Estoque)().Any(Function(C) C.Descricao = Texto AndAlso C.Ordem <> Ordem AndAlso C.Ordem_Filial = Filial)
        End Using
    End Function

    ''' <summary>Reads the count's items again.</summary>
    Public Sub Carregar()
        Controlador_Contagem_Produtos.Pesquisar()
        Envia_Propriedade_Alterada("Controlador_Contagem_Produtos")
    End Sub
#End Region

#Region "Iniciar"
    ''' <summary>
    ''' Writes the count: a new one (a description is required) gets the next number of the branch, is started and lists
    ''' its products with their stock; a started one keeps its description.
    ''' </summary>
    Public Function Gravar() As Task
        If String.IsNullOrWhiteSpace(Linha.Descricao) Then Throw New Campo_Obrigatorio_Branco("Descrição")
        Dim Nova = Linha.Ordem = 0
        If Nova Then
            Linha.Ordem_Classe = Ordem_Detalhe(Detalhe_Classe)
            Linha.Ordem_Subclasse = Ordem_Detalhe(Detalhe_Subclasse)
            Linha.Ordem_Grupo = Ordem_Detalhe(Detalhe_Grupo)
            Linha.Ordem_Familia = Ordem_Detalhe(Detalhe_Familia)
            Linha.Ordem_Fabricante = Ordem_Detalhe(Detalhe_Fabricante)
            Linha.Ordem_Pesquisa1 = Ordem_Detalhe(Detalhe_Pesquisa1)
            Linha.Ordem_Pesquisa2 = Ordem_Detalhe(Detalhe_Pesquisa2)
            Linha.Ordem_Pesquisa3 = Ordem_Detalhe(Detalhe_Pesquisa3)
            Linha.Ordem_Localizacao = Ordem_Detalhe(Detalhe_Localizacao)
            Linha.Ordem_Fornecedor = Ordem_Detalhe(Detalhe_Fornecedor)
            Linha.Ordem_Filial = Ambiente.Filial_Atual.Instancia.Ordem
            Linha.Data_Criacao = Date.Now
            Linha.Ordem_Funcionario_Criacao = Ambiente.Usuario_Atual.Instancia.Ordem
            Linha.Situacao = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Situacao_Contagem.Iniciada))
        End If
        Dim Contagem = Linha
        Return Task.Run(Sub()
                            If Nova Then
                                Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
                                    Dim Filial = Contagem.Ordem_Filial
                                    Contagem.Numero = If(Contexto.Set(Of Contagem_Estoque)().Where(Function(C) C.Ordem_Filial = Filial).Max(Function(C) CType(C.Numero, Integer?)), 0) + 1
                                End Using
                            End If
                            Gravar_Linha()
                            If Nova Then Listar_Produtos(Contagem)
                            Envia_Propriedade_Alterada("Permitir_Operacao")
                            Envia_Propriedade_Alterada("Controlador_Contagem_Produtos")
                        End Sub)
    End Function

    ''' <summary>The products a count lists: of its kind (normal: none of grid, series, lot or edition) and classification (of the supplier: among its suppliers), controlling stock.</summary>
    Public Shared Function Produtos_Da_Contagem(Produtos As IQueryable(Of Prod_Serv), Fornecedores As IQueryable(Of Prod_Serv_Fornecedores), C As Contagem_Estoque) As IQueryable(Of Prod_Serv)
        Dim Especiais = {"G", "S", "L", "E", "V"}
        Dim Tipo = If(C.Tipo_Produtos, "")
        Dim Consulta = If(Especiais.Contains(Tipo), Produtos.Where(Function(P) P.Tipo = Tipo), Produtos.Where(Function(P) Not Especiais.Contains(P.Tipo)))
        Consulta = Consulta.Where(Function(P) P.Controla_Estoque <> 0)
        If C.Ordem_Classe <> 0 Then Consulta = Consulta.Where(Function(P) P.Ordem_Classe = C.Ordem_Classe)
        If C.Ordem_Subclasse <> 0 Then Consulta = Consulta.Where(Function(P) P.Ordem_Subclasse = C.Ordem_Subclasse)
        If C.Ordem_Grupo <> 0 Then Consulta = Consulta.Where(Function(P) P.Ordem_Grupo = C.Ordem_Grupo)
        If C.Ordem_Familia <> 0 Then Consulta = Consulta.Where(Function(P) P.Ordem_Familia = C.Ordem_Familia)
        If C.Ordem_Fabricante <> 0 Then Consulta = Consulta.Where(Function(P) P.Ordem_Fabricante = C.Ordem_Fabricante)
        If C.Ordem_Pesquisa1 <> 0 Then Consulta = Consulta.Where(Function(P) P.Ordem_Pesquisa1 = C.Ordem_Pesquisa1)
        If C.Ordem_Pesquisa2 <> 0 Then Consulta = Consulta.Where(Function(P) P.Ordem_Pesquisa2 = C.Ordem_Pesquisa2)
        If C.Ordem_Pesquisa3 <> 0 Then Consulta = Consulta.Where(Function(P) P.Ordem_Pesquisa3 = C.Ordem_Pesquisa3)
        If C.Ordem_Fornecedor <> 0 Then
            Dim Fornecedor = C.Ordem_Fornecedor
            Consulta = Consulta.Where(Function(P) Fornecedores.Any(Function(F) F.Ordem_Prod_Serv = P.Ordem AndAlso F.Ordem_Cli_For = Fornecedor))
        End If
        Return Consulta
    End Function

    ''' <summary>Writes the items of a new count: one per product, grid item or edition, with the stock of the branch now, as the filters ask.</summary>
    Private Sub Listar_Produtos(Contagem As Contagem_Estoque)
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Dim Produtos = Produtos_Da_Contagem(Contexto.Set(Of Prod_Serv)().AsNoTracking(), Contexto.Set(Of Prod_Serv_Fornecedores)().AsNoTracking(), Contagem).ToList()
            If Contagem.Ordem_Localizacao <> 0 Then
                Dim Localizados = Contexto.Set(Of View_Prod_Serv_Localizacoes)().Where(Function(L) L.Ordem_Filial = Contagem.Ordem_Filial AndAlso L.Ordem_Localizacao = Contagem.Ordem_Localizacao).
                                  Select(Function(L) L.Ordem_Prod_Serv).ToList()
                Produtos = Produtos.Where(Function(P) Localizados.Contains(P.Ordem)).ToList()
            End If
            Produtos = Produtos.Where(Function(P) (Incluir_Inativos OrElse Not P.Inativo) AndAlso (P.Uso_Interno OrElse Not Incluir_Somente_Uso_Interno)).ToList()
            Dim Ordens = Produtos.Select(Function(P) P.Ordem).ToList()
            Dim Grades = Contexto.Set(Of View_Prod_Serv_Grade)().AsNoTracking().Where(Function(G) Ordens.Contains(G.Ordem_Prod_Serv.Value)).ToList()
            Dim Edicoes = Contexto.Set(Of View_Prod_Serv_Edicao)().AsNoTracking().Where(Function(E) Ordens.Contains(E.Ordem_Prod_Serv)).ToList()
            Dim Itens = Contexto.Set(Of View_Movimento_Prod_Serv)().AsNoTracking()
            Dim Movimentos = Contexto.Set(Of Movimento)().AsNoTracking()
            Dim Lotes = Contexto.Set(Of View_Movimento_Prod_Serv_Lote)().AsNoTracking()
            Dim Series = Contexto.Set(Of View_Movimento_Prod_Serv_Serie)().AsNoTracking()
            For Each Produto In Produtos
                Dim Variacoes As New List(Of Integer())
                Dim Da_Grade = Grades.Where(Function(G) G.Ordem_Prod_Serv = Produto.Ordem).ToList()
                Dim Das_Edicoes = Edicoes.Where(Function(E) E.Ordem_Prod_Serv = Produto.Ordem).ToList()
                If Da_Grade.Count > 0 Then
                    Variacoes.AddRange(Da_Grade.Select(Function(G) New Integer() {G.Ordem_Cor, G.Ordem_Tamanho, 0}))
                ElseIf Das_Edicoes.Count > 0 Then
                    Variacoes.AddRange(Das_Edicoes.Select(Function(E) New Integer() {0, 0, E.Ordem}))
                Else
                    Variacoes.Add(New Integer() {0, 0, 0})
                End If
                For Each V In Variacoes
                    Dim Existente = Funcoes_Util_Dados.Saldo_Estoque(Itens, Movimentos, Lotes, Series, Contagem.Ordem_Filial, Produto.Ordem, V(1), V(0), V(2), 0, 0, 0)
                    If (Nao_Incluir_Estoque_Zero AndAlso Existente = 0) OrElse (Nao_Incluir_Estoque_Negativo AndAlso Existente < 0) OrElse (Incluir_Somente_Estoque_Negativo AndAlso Existente >= 0) Then Continue For
                    Contexto.Set(Of Contagem_Estoque_Itens)().Add(New Contagem_Estoque_Itens With {.Ordem_Contagem_Estoque = Contagem.Ordem, .Ordem_Prod_Serv = Produto.Ordem,
                                                                                                   .Ordem_Cor = V(0), .Ordem_Tamanho = V(1), .Ordem_Edicao = V(2), .Qtde_Existente = Existente})
                Next
            Next
            Contexto.SaveChanges()
        End Using
    End Sub
#End Region

#Region "Zerar e acertar"
    ''' <summary>
    ''' Counts as 0 the items not typed (Qtde_Digitada empty): all of the count, those of series or lot products, or only
    ''' those listed now (Filtrados).
    ''' </summary>
    Public Sub Colocar_Zero_Para_Nao_Digitados(Optional Tipo As Enum_Tipo_Zerar_Estoque = Enum_Tipo_Zerar_Estoque.Todos)
        Dim Ordem = Linha.Ordem
        Dim Listados = Controlador_Contagem_Produtos.Itens.Select(Function(I) I.Ordem).ToList()
        Dim Tipo_Produto = If(Tipo = Enum_Tipo_Zerar_Estoque.Series, "S", If(Tipo = Enum_Tipo_Zerar_Estoque.Lote, "L", ""))
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Dim Consulta = From I In Contexto.Set(Of Contagem_Estoque_Itens)()
                           Join P In Contexto.Set(Of Prod_Serv)() On I.Ordem_Prod_Serv Equals CType(P.Ordem, Integer?)
                           Where I.Ordem_Contagem_Estoque = Ordem AndAlso I.Qtde_Digitada Is Nothing AndAlso (Tipo_Produto = "" OrElse P.Tipo = Tipo_Produto)
                           Select I
            For Each Item In Consulta.ToList()
                If Tipo = Enum_Tipo_Zerar_Estoque.Filtrados AndAlso Not Listados.Contains(Item.Ordem) Then Continue For
                Item.Qtde_Digitada = 0
                Item.Diferenca = -Item.Qtde_Existente
                Item.Data_Alteracao = Date.Now
                Item.Ordem_Funcionario_Alteracao = Ambiente.Usuario_Atual.Instancia.Ordem
            Next
            Contexto.SaveChanges()
        End Using
    End Sub

    ''' <summary>The items whose stock the adjustment changes: typed, with a difference and not marked not to correct ("N").</summary>
    Public Shared Function Itens_A_Acertar(Itens As IEnumerable(Of Contagem_Estoque_Itens)) As List(Of Contagem_Estoque_Itens)
        Return Itens.Where(Function(I) I.Qtde_Digitada.HasValue AndAlso I.Qtde_Digitada.Value <> I.Qtde_Existente AndAlso I.Corrigir.GetValueOrDefault(True)).ToList()
    End Function

    ''' <summary>
    ''' Writes the differences of the count into the stock of the branch (an entry movement with the quantities counted
    ''' above the stock, an exit one with those below, their items' stock effected, each of the kind of a stock adjustment:
    ''' Operacao_Entrada.Inventario, Operacao_Saida.SAIDA_AJUSTE_ESTOQUE; a lot or serial product's item moves, each way, the
    ''' lots and serial numbers of Lotes_Series_Do_Acerto) and concludes the count;
    ''' Quantidade_Diferencas tells how many items had a difference.
    ''' </summary>
    Public Function Acertar_Estoque() As Task
        If Not Permitir_Operacao Then Throw New Exception("Somente uma contagem iniciada pode acertar o estoque.")
        Dim Contagem = Linha
        Return Task.Run(Sub()
                            Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
                                Dim Ordem = Contagem.Ordem
                                Dim Digitados = Contexto.Set(Of Contagem_Estoque_Itens)().Where(Function(I) I.Ordem_Contagem_Estoque = Ordem).ToList().Where(Function(I) I.Qtde_Digitada.HasValue).ToList()
                                Dim Ordens = Digitados.Select(Function(I) I.Ordem_Prod_Serv).ToList()
                                Dim Produtos = Contexto.Set(Of Prod_Serv)().AsNoTracking().Where(Function(P) Ordens.Contains(P.Ordem)).ToList()
                                ' A lot or serial product's item counted as many as it had may still have found or missed lots or serial numbers.
                                Dim Acertar = Itens_A_Acertar(Digitados).Union(Digitados.Where(Function(I) I.Corrigir.GetValueOrDefault(True) AndAlso Produtos.Any(Function(P) P.Ordem = I.Ordem_Prod_Serv AndAlso {"L", "S"}.Contains(P.Tipo)))).ToList()
                                Dim Lotes_Series = {True, False}.ToDictionary(Function(Entrada) Entrada, Function(Entrada) Acertar.ToDictionary(Function(I) I, Function(I) Lotes_Series_Do_Acerto(Contexto, I, Produtos.First(Function(P) P.Ordem = I.Ordem_Prod_Serv), Contagem.Ordem_Filial, Entrada)))
                                Acertar.RemoveAll(Function(I) Lotes_Series.Values.All(Function(D) D(I) IsNot Nothing AndAlso D(I).Item1.Count + D(I).Item2.Count = 0))
                                For Each Entrada In {True, False}
                                    Dim Do_Lote_Serie = Lotes_Series(Entrada)
                                    Dim Quantidades = Acertar.ToDictionary(Function(I) I, Function(I) If(Do_Lote_Serie(I) IsNot Nothing, Do_Lote_Serie(I).Item1.Sum(Function(L) L.Quantidade_Itens) + Do_Lote_Serie(I).Item2.Count,
                                                                                                    If((I.Qtde_Digitada.Value > I.Qtde_Existente) = Entrada, Math.Abs(I.Qtde_Digitada.Value - I.Qtde_Existente), 0D)))
                                    Dim Do_Tipo = Acertar.Where(Function(I) Quantidades(I) > 0).ToList()
                                    If Do_Tipo.Count = 0 Then Continue For
                                    Dim Operacao = If(Entrada, Tipos_Operacao.Entrada, Tipos_Operacao.Saida)
                                    Dim Movimento As New Movimento With {.Ordem_Filial = Contagem.Ordem_Filial, .Data = Date.Today, .Efetivado_Estoque = True,
                                                                         .Sequencia = Classe_Movimento.Proxima_Sequencia(Contexto.Set(Of Movimento)(), Contagem.Ordem_Filial),
                                                                         .Entrada_Saida = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Operacao)),
                                                                         .Tipo_Operacao = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(If(Entrada, CType(Operacao_Entrada.Inventario, [Enum]), Operacao_Saida.SAIDA_AJUSTE_ESTOQUE))),
                                                                         .Observacao = "Acerto da contagem de estoque " & Contagem.Numero & " - " & Contagem.Descricao}
                                    Contexto.Set(Of Movimento)().Add(Movimento)
                                    Contexto.SaveChanges()
                                    Contexto.Set(Of View_Movimento_Pesquisa)().Add(View_Movimento_Pesquisa.Do_Movimento(Movimento))
                                    For Each Item In Do_Tipo
                                        Dim Produto = Produtos.First(Function(P) P.Ordem = Item.Ordem_Prod_Serv)
                                        Dim Quantidade = Quantidades(Item)
                                        Dim Linha_Item = Contexto.Set(Of View_Movimento_Prod_Serv)().Add(New View_Movimento_Prod_Serv With {
                                            .Ordem_Movimento = Movimento.Ordem, .Ordem_Prod_Serv = Produto.Ordem, .Codigo = Produto.Codigo, .Nome = Produto.Nome, .Tipo = Produto.Tipo,
                                            .Ordem_Cor = Item.Ordem_Cor, .Ordem_Tamanho = Item.Ordem_Tamanho, .Ordem_Edicao = Item.Ordem_Edicao,
                                            .Quantidade = Quantidade, .Estoque_Efetivado = Quantidade})
                                        If Do_Lote_Serie(Item) Is Nothing Then Continue For
                                        For Each Lote In Do_Lote_Serie(Item).Item1
                                            Lote.Ordem_Movimento = Movimento.Ordem
                                            Linha_Item.NView_Movimento_Prod_Serv_Lote.Add(Lote)
                                        Next
                                        For Each Serie In Do_Lote_Serie(Item).Item2
                                            Serie.Ordem_Movimento = Movimento.Ordem
                                            Linha_Item.NView_Movimento_Prod_Serv_Serie.Add(Serie)
                                        Next
                                    Next
                                    Contexto.SaveChanges()
                                Next
                                Dim Gravada = Contexto.Set(Of Contagem_Estoque)().Find(Ordem)
                                Gravada.Situacao = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Situacao_Contagem.Concluida))
                                Gravada.Data_Conclusao = Date.Now
                                Contexto.SaveChanges()
                                Contagem.Situacao = Gravada.Situacao
                                Contagem.Data_Conclusao = Gravada.Data_Conclusao
                                Quantidade_Diferencas = Acertar.Count
                            End Using
                            Envia_Propriedade_Alterada("Permitir_Operacao")
                        End Sub)
    End Function

    ''' <summary>
    ''' The lots and serial numbers the adjustment moves of an item of a lot or serial product (Nothing for the others), as a
    ''' movement's item names them, with the key of the product's lot or serial number: of a lot product, each lot whose
    ''' quantity counted is above (Entrada) or below what the branch has of it in stock, by the difference (a lot the product
    ''' has not yet is registered first); of a serial product, the serial numbers counted that the branch has not in stock
    ''' (Entrada: registered or made available again) or those it has that the count did not find (taken).
    ''' </summary>
    Private Shared Function Lotes_Series_Do_Acerto(Contexto As S9DbContext, Item As Contagem_Estoque_Itens, Produto As Prod_Serv, Filial As Integer, Entrada As Boolean) As Tuple(Of List(Of View_Movimento_Prod_Serv_Lote), List(Of View_Movimento_Prod_Serv_Serie))
        Dim Ordem_Item = Item.Ordem
        Dim Ordem_Produto As Integer? = Produto.Ordem
        Dim Lotes As New List(Of View_Movimento_Prod_Serv_Lote), Series As New List(Of View_Movimento_Prod_Serv_Serie)
        If Produto.Tipo = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Tipos_Prod_Serv.Lote)) Then
            Dim Contados = Contexto.Set(Of Contagem_Estoque_Itens_Lotes)().AsNoTracking().Where(Function(L) L.Ordem_Contagem_Estoque_Item = Ordem_Item).ToList()
            Dim Em_Estoque = Contexto.Set(Of View_Prod_Serv_Lotes)().AsNoTracking().Where(Function(L) L.Ordem_Prod_Serv = Ordem_Produto AndAlso L.Ordem_Filial = Filial AndAlso L.Quantidade <> 0).ToList()
            For Each Texto In Contados.Select(Function(L) L.Lote.Trim()).Union(Em_Estoque.Select(Function(L) L.Lote.Trim()), StringComparer.OrdinalIgnoreCase).ToList()
                Dim Contado = Contados.FirstOrDefault(Function(L) String.Equals(L.Lote.Trim(), Texto, StringComparison.OrdinalIgnoreCase))
                Dim Diferenca = If(Contado Is Nothing, 0D, Contado.Quantidade) - Em_Estoque.Where(Function(L) String.Equals(L.Lote.Trim(), Texto, StringComparison.OrdinalIgnoreCase)).Sum(Function(L) L.Quantidade)
                If Diferenca = 0 OrElse (Diferenca > 0) <> Entrada Then Continue For
                Dim Registrado = Contexto.Set(Of Prod_Serv_Lote)().FirstOrDefault(Function(L) L.Ordem_Prod_Serv = Ordem_Produto AndAlso L.Lote = Texto)
                If Registrado Is Nothing Then
                    Registrado = Contexto.Set(Of Prod_Serv_Lote)().Add(New Prod_Serv_Lote With {.Ordem_Prod_Serv = Produto.Ordem, .Lote = Texto, .Quantidade = Diferenca,
                                                                                            .Data_Fabricacao = Contado.Data_Fabricacao, .Data_Validade = Contado.Data_Validade})
                    Contexto.SaveChanges()
                End If
                Lotes.Add(New View_Movimento_Prod_Serv_Lote With {.Ordem_Prod_Serv = Produto.Ordem, .Ordem_Prod_Serv_Lote = Registrado.Ordem, .Lote = Registrado.Lote,
                                                                  .Quantidade_Itens = Math.Abs(Diferenca), .Estoque_Efetivado = Math.Abs(Diferenca),
                                                                  .Data_Fabricacao = Registrado.Data_Fabricacao, .Data_Validade = Registrado.Data_Validade})
            Next
        ElseIf Produto.Tipo = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Tipos_Prod_Serv.Serie)) Then
            Dim Contadas = Contexto.Set(Of Contagem_Estoque_Itens_Series)().AsNoTracking().Where(Function(S) S.Ordem_Contagem_Estoque_Item = Ordem_Item).Select(Function(S) S.Serie).ToList().Select(Function(S) S.Trim())
            Dim Em_Estoque = Contexto.Set(Of View_Prod_Serv_Series)().AsNoTracking().Where(Function(S) S.Ordem_Prod_Serv = Produto.Ordem AndAlso S.Ordem_Filial = Filial).Select(Function(S) S.Serie).ToList().Select(Function(S) S.Trim())
            For Each Texto In If(Entrada, Contadas.Except(Em_Estoque, StringComparer.OrdinalIgnoreCase), Em_Estoque.Except(Contadas, StringComparer.OrdinalIgnoreCase)).ToList()
                Dim Registrada = Contexto.Set(Of Prod_Serv_Serie)().FirstOrDefault(Function(S) S.Ordem_Prod_Serv = Ordem_Produto AndAlso S.Serie = Texto)
                If Registrada Is Nothing Then
                    Registrada = Contexto.Set(Of Prod_Serv_Serie)().Add(New Prod_Serv_Serie With {.Ordem_Prod_Serv = Produto.Ordem, .Serie = Texto})
                    Contexto.SaveChanges()
                End If
                Registrada.Disponivel = Entrada
                Series.Add(New View_Movimento_Prod_Serv_Serie With {.Ordem_Prod_Serv = Produto.Ordem, .Ordem_Prod_Serv_Serie = Registrada.Ordem, .Serie = Registrada.Serie,
                                                                    .Quantidade_Itens = 1D, .Estoque_Efetivado = 1D})
            Next
        Else
            Return Nothing
        End If
        Return Tuple.Create(Lotes, Series)
    End Function
#End Region

End Class
