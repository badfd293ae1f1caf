Imports System.Data.Entity
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' Controller of the products and services (table Prod_Serv): the register screen's row, the
''' searches of the search screens (filtered by Controlador_Filtro) and duplicate checks.
''' </summary>
Public Class Classe_ProdServ
    Inherits S9Classe_Dados(Of Prod_Serv)
    Implements IClasse_Dados_Busca_Simples

    Private _Controlador_Filtro As Classe_ProdServ_Filtros
    Private _Texto_Pesquisa As String = ""

    ''' <summary>
    ''' With_Colecoes: the related rows of a product (prices, stock ...) are read with it.
    ''' With_Informacoes_Complementares: its complementary data too.
    ''' </summary>
    Public Sub New(Optional With_Colecoes As Boolean = False, Optional With_Informacoes_Complementares As Boolean = False)
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
        Me.With_Colecoes = With_Colecoes
        Me.With_Informacoes_Complementares = With_Informacoes_Complementares
        ' Another product read has prices of its own: the prices tab reads them (Controlador_Precos of that product) again.
        AddHandler PropertyChanged, Sub(S, E) If E.PropertyName = "Linha" Then Envia_Propriedade_Alterada("View_Prod_Serv_Altera_Precos")
    End Sub

    Public ReadOnly Property With_Colecoes As Boolean
    Public ReadOnly Property With_Informacoes_Complementares As Boolean

    Private _Configuracao As Classe_ProdServ_Configuracoes

    ''' <summary>The settings of the register (read on first use).</summary>
    Public ReadOnly Property Configuracao As Classe_ProdServ_Configuracoes
        Get
            If _Configuracao Is Nothing Then _Configuracao = New Classe_ProdServ_Configuracoes
            Return _Configuracao
        End Get
    End Property

    Private _Controlador_Permissoes As Classe_ProdServ_Permissoes

    ''' <summary>The permissions of the user on the register (read on first use).</summary>
    Public ReadOnly Property Controlador_Permissoes As Classe_ProdServ_Permissoes
        Get
            If _Controlador_Permissoes Is Nothing Then _Controlador_Permissoes = New Classe_ProdServ_Permissoes(Ambiente.Usuario_Atual.Instancia.Ordem)
            Return _Controlador_Permissoes
        End Get
    End Property

    ''' <summary>Whether the searches read the photos of the rows (the full search layout shows them).</summary>
    Public Property Pesquisar_Fotos As Boolean

    ''' <summary>A product (Ordem) the searches never list: the one being edited (0: none).</summary>
    Public Property Ordem_Produto_Ignorar As Integer

#Region "Filtros"
    Public Property Controlador_Filtro As Classe_ProdServ_Filtros
        Get
            If _Controlador_Filtro Is Nothing Then _Controlador_Filtro = New Classe_ProdServ_Filtros(True)
            Return _Controlador_Filtro
        End Get
        Set(value As Classe_ProdServ_Filtros)
            _Controlador_Filtro = value
            Envia_Propriedade_Alterada("Controlador_Filtro")
        End Set
    End Property

    ''' <summary>Searches the items whose name, nickname or code holds the text, within the filters.</summary>
    Public Overloads Sub Pesquisar(Texto As String) Implements IClasse_Dados_Busca_Simples.Pesquisar
        _Texto_Pesquisa = If(Texto, "").Trim()
        If Controlador_Filtro.Registros_Pagina > 0 Then Qtde_Por_Pagina = Controlador_Filtro.Registros_Pagina
        MyBase.Pesquisar()
    End Sub

    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Return Filtrar(Contexto_Pesquisa.Set(Of Prod_Serv)(), _Texto_Pesquisa, Controlador_Filtro, Ordem_Produto_Ignorar)
    End Function

    ''' <summary>The items of Consulta that hold Texto and meet the filters, in name order.</summary>
    Public Shared Function Filtrar(Consulta As IQueryable(Of Prod_Serv), Texto As String, Filtro As Classe_ProdServ_Filtros, Optional Ordem_Ignorar As Integer = 0) As IQueryable(Of Prod_Serv)
        Dim Tipos = Filtro.Tipos_Selecionados()
        Consulta = Consulta.Where(Function(P) Tipos.Contains(P.Tipo))
        If Ordem_Ignorar <> 0 Then Consulta = Consulta.Where(Function(P) P.Ordem <> Ordem_Ignorar)
        Consulta = Filtrar_Classificacao(Consulta, Filtro)

        Texto = If(Texto, "").Trim()
        If Texto <> "" Then
            If Filtro.Buscar_Apenas_Pelo_Inicio Then
                Consulta = Consulta.Where(Function(P) P.Nome.StartsWith(Texto) OrElse P.Apelido.StartsWith(Texto) OrElse P.Codigo = Texto)
            Else
                Consulta = Consulta.Where(Function(P) P.Nome.Contains(Texto) OrElse P.Apelido.Contains(Texto) OrElse P.Codigo = Texto)
            End If
        End If

        Return Consulta.OrderBy(Function(P) P.Nome).ThenBy(Function(P) P.Ordem)
    End Function

    ''' <summary>The items of Consulta of the class, subclass, group, family, manufacturer, sale unit and free search values
    ''' chosen in the filters (none: any), and of the situations ticked.</summary>
    Public Shared Function Filtrar_Classificacao(Consulta As IQueryable(Of Prod_Serv), Filtro As Classe_ProdServ_Filtros) As IQueryable(Of Prod_Serv)
        Dim Classe = Filtro.Ordem_Filtro("Ordem_Classe")
        Dim Subclasse = Filtro.Ordem_Filtro("Ordem_Subclasse")
        Dim Grupo = Filtro.Ordem_Filtro("Ordem_Grupo")
        Dim Familia = Filtro.Ordem_Filtro("Ordem_Familia")
        Dim Fabricante = Filtro.Ordem_Filtro("Ordem_Fabricante")
        Dim Unidade = Filtro.Ordem_Filtro("Ordem_Unidade_Venda")
        Dim Pesquisa1 = Filtro.Ordem_Pesquisa(1)
        Dim Pesquisa2 = Filtro.Ordem_Pesquisa(2)
        Dim Pesquisa3 = Filtro.Ordem_Pesquisa(3)
        If Classe <> 0 Then Consulta = Consulta.Where(Function(P) P.Ordem_Classe = Classe)
        If Subclasse <> 0 Then Consulta = Consulta.Where(Function(P) P.Ordem_Subclasse = Subclasse)
        If Grupo <> 0 Then Consulta = Consulta.Where(Function(P) P.Ordem_Grupo = Grupo)
        If Familia <> 0 Then Consulta = Consulta.Where(Function(P) P.Ordem_Familia = Familia)
        If Fabricante <> 0 Then Consulta = Consulta.Where(Function(P) P.Ordem_Fabricante = Fabricante)
        If Unidade <> 0 Then Consulta = Consulta.Where(Function(P) P.Ordem_Unidade_Venda = Unidade)
        If Pesquisa1 <> 0 Then Consulta = Consulta.Where(Function(P) P.Ordem_Pesquisa1 = Pesquisa1)
        If Pesquisa2 <> 0 Then Consulta = Consulta.Where(Function(P) P.Ordem_Pesquisa2 = Pesquisa2)
        If Pesquisa3 <> 0 Then Consulta = Consulta.Where(Function(P) P.Ordem_Pesquisa3 = Pesquisa3)
        If Filtro.Sit_Nao_Incluir_Listas Then Consulta = Consulta.Where(Function(P) P.Nao_Incluir_Tabela)
        If Filtro.Sit_Nao_Imprime_Etiqueta Then Consulta = Consulta.Where(Function(P) P.Nao_Imprimir_Etiqueta)
        If Filtro.Sit_Complemento_Nome Then Consulta = Consulta.Where(Function(P) P.Permite_Complemento)
        Return Consulta
    End Function
#End Region

#Region "Linha"
    ''' <summary>True when another item already uses the code.</summary>
    Public Function Busca_Codigo_Repitido(Codigo As Object) As Boolean
        Return Busca_Codigo_Repetido(Codigo) <> ""
    End Function

    ''' <summary>The code and name of another item that already uses the code ("" when none).</summary>
    Public Function Busca_Codigo_Repetido(Codigo As Object) As String
        Dim Texto = Convert.ToString(Codigo).Trim()
        If Texto = "" Then Return ""
        Dim Outro = Outro_Com(Function(P) P.Codigo = Texto)
        If Outro Is Nothing Then Return ""
        Return Outro.Codigo & " - " & Outro.Nome
    End Function

    ''' <summary>The code of another item of the same name ("" when none).</summary>
    Public Function Busca_Nome_Repetido(Nome As String) As String
        Dim Texto = If(Nome, "").Trim()
        If Texto = "" Then Return ""
        Dim Outro = Outro_Com(Function(P) P.Nome = Texto)
        Return If(Outro Is Nothing, "", Outro.Codigo)
    End Function

    ''' <summary>
    ''' The code and name of another item that has the code among its six supplier codes (Cod_Fornec1 to 6), "" when
    ''' none (or the code is blank).
    ''' </summary>
    Public Function Busca_Codigo_Fornecedor_Repetido(Codigo As String) As String
        Dim Texto = If(Codigo, "").Trim()
        If Texto = "" Then Return ""
        Dim Outro = Outro_Com(Function(P) P.Cod_Fornec1 = Texto OrElse P.Cod_Fornec2 = Texto OrElse P.Cod_Fornec3 = Texto OrElse
                                          P.Cod_Fornec4 = Texto OrElse P.Cod_Fornec5 = Texto OrElse P.Cod_Fornec6 = Texto)
        If Outro Is Nothing Then Return ""
        Return Outro.Codigo & " - " & Outro.Nome
    End Function

    Private _Funcionario_Cadastrou As String = ""

    ''' <summary>The name of the employee who registered the item (Carrega_Dados_Funcionario_Cadastrou).</summary>
    Public ReadOnly Property Funcionario_Cadastrou As String
        Get
            Return _Funcionario_Cadastrou
        End Get
    End Property

    ''' <summary>Reads the name of the employee who registered the current item, as the register's registration note shows it.</summary>
    Public Sub Carrega_Dados_Funcionario_Cadastrou()
        Dim Ordem = If(Linha Is Nothing, 0, Linha.Ordem_Funcionario_Cadastro)
        If Ordem = 0 Then
            _Funcionario_Cadastrou = ""
        Else
            Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
                _Funcionario_Cadastrou = If(Contexto.Set(Of Funcionarios)().Where(Function(F) F.Ordem = Ordem).Select(Function(F) F.Nome).FirstOrDefault(), "")
            End Using
        End If
        Envia_Propriedade_Alterada("Funcionario_Cadastrou")
    End Sub

    Private Function Outro_Com(Condicao As Linq.Expressions.Expression(Of Func(Of Prod_Serv, Boolean))) As Prod_Serv
        Dim Ordem_Atual = If(Linha Is Nothing, 0, Linha.Ordem)
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Return Contexto.Set(Of Prod_Serv)().AsNoTracking().Where(Condicao).FirstOrDefault(Function(P) P.Ordem <> Ordem_Atual)
        End Using
    End Function
#End Region

#Region "Detalhes"
    Private _Detalhe_Classe As Detalhes_Sub_Tabela(Of Classes)

    ''' <summary>The class of the item.</summary>
    Public ReadOnly Property Detalhe_Classe As Detalhes_Sub_Tabela(Of Classes)
        Get
            If _Detalhe_Classe Is Nothing Then _Detalhe_Classe = New Detalhes_Sub_Tabela(Of Classes)(Conexao, "Codigo", "Nome", "Ordem")
            Return _Detalhe_Classe
        End Get
    End Property

    Private _Detalhe_Subclasse As Detalhes_Sub_Tabela(Of Subclasses)

    ''' <summary>The subclass of the item.</summary>
    Public ReadOnly Property Detalhe_Subclasse As Detalhes_Sub_Tabela(Of Subclasses)
        Get
            If _Detalhe_Subclasse Is Nothing Then _Detalhe_Subclasse = New Detalhes_Sub_Tabela(Of Subclasses)(Conexao, "Codigo", "Nome", "Ordem")
            Return _Detalhe_Subclasse
        End Get
    End Property

    Private _Detalhe_Grupo As Detalhes_Sub_Tabela(Of Grupos)

    ''' <summary>The group of the item.</summary>
    Public ReadOnly Property Detalhe_Grupo As Detalhes_Sub_Tabela(Of Grupos)
        Get
            If _Detalhe_Grupo Is Nothing Then _Detalhe_Grupo = New Detalhes_Sub_Tabela(Of Grupos)(Conexao, "Codigo", "Nome", "Ordem")
            Return _Detalhe_Grupo
        End Get
    End Property

    Private _Detalhe_Familia As Detalhes_Sub_Tabela(Of Familias)

    ''' <summary>The family of the item.</summary>
    Public ReadOnly Property Detalhe_Familia As Detalhes_Sub_Tabela(Of Familias)
        Get
            If _Detalhe_Familia Is Nothing Then _Detalhe_Familia = New Detalhes_Sub_Tabela(Of Familias)(Conexao, "Codigo", "Nome", "Ordem")
            Return _Detalhe_Familia
        End Get
    End Property

    Private _Detalhe_Fabricante As Detalhes_Sub_Tabela(Of Fabricantes)

    ''' <summary>The manufacturer of the item.</summary>
    Public ReadOnly Property Detalhe_Fabricante As Detalhes_Sub_Tabela(Of Fabricantes)
        Get
            If _Detalhe_Fabricante Is Nothing Then _Detalhe_Fabricante = New Detalhes_Sub_Tabela(Of Fabricantes)(Conexao, "Codigo", "Nome", "Ordem")
            Return _Detalhe_Fabricante
        End Get
    End Property

    Private _Detalhe_Moeda As Detalhes_Sub_Tabela(Of Moedas)

    ''' <summary>The currency of the item's prices.</summary>
    Public ReadOnly Property Detalhe_Moeda As Detalhes_Sub_Tabela(Of Moedas)
        Get
            If _Detalhe_Moeda Is Nothing Then _Detalhe_Moeda = New Detalhes_Sub_Tabela(Of Moedas)(Conexao, "Codigo", "Nome", "Ordem")
            Return _Detalhe_Moeda
        End Get
    End Property

    Private _Detalhe_Pesquisa1 As Detalhes_Sub_Tabela(Of Pesquisa1)

    ''' <summary>The value of the item's free search field 1.</summary>
    Public ReadOnly Property Detalhe_Pesquisa1 As Detalhes_Sub_Tabela(Of Pesquisa1)
        Get
            If _Detalhe_Pesquisa1 Is Nothing Then _Detalhe_Pesquisa1 = New Detalhes_Sub_Tabela(Of Pesquisa1)(Conexao, "Codigo", "Nome", "Ordem")
            Return _Detalhe_Pesquisa1
        End Get
    End Property

    Private _Detalhe_Pesquisa2 As Detalhes_Sub_Tabela(Of Pesquisa2)

    ''' <summary>The value of the item's free search field 2.</summary>
    Public ReadOnly Property Detalhe_Pesquisa2 As Detalhes_Sub_Tabela(Of Pesquisa2)
        Get
            If _Detalhe_Pesquisa2 Is Nothing Then _Detalhe_Pesquisa2 = New Detalhes_Sub_Tabela(Of Pesquisa2)(Conexao, "Codigo", "Nome", "Ordem")
            Return _Detalhe_Pesquisa2
        End Get
    End Property

    Private _Detalhe_Pesquisa3 As Detalhes_Sub_Tabela(Of Pesquisa3)

    ''' <summary>The value of the item's free search field 3.</summary>
    Public ReadOnly Property Detalhe_Pesquisa3 As Detalhes_Sub_Tabela(Of Pesquisa3)
        Get
            If _Detalhe_Pesquisa3 Is Nothing Then _Detalhe_Pesquisa3 = New Detalhes_Sub_Tabela(Of Pesquisa3)(Conexao, "Codigo", "Nome", "Ordem")
            Return _Detalhe_Pesquisa3
        End Get
    End Property

    Private _Detalhe_Unidade_Venda As Detalhes_Sub_Tabela(Of Unidades_Venda)

    ''' <summary>The unit the item is sold in.</summary>
    Public ReadOnly Property Detalhe_Unidade_Venda As Detalhes_Sub_Tabela(Of Unidades_Venda)
        Get
            If _Detalhe_Unidade_Venda Is Nothing Then _Detalhe_Unidade_Venda = New Detalhes_Sub_Tabela(Of Unidades_Venda)(Conexao, "Codigo", "Nome", "Ordem")
            Return _Detalhe_Unidade_Venda
        End Get
    End Property

    Private _Detalhe_Mensagens_Nota As Detalhes_Sub_Tabela(Of Mensagens_Nota)

    ''' <summary>The message printed on the invoice of the item.</summary>
    Public ReadOnly Property Detalhe_Mensagens_Nota As Detalhes_Sub_Tabela(Of Mensagens_Nota)
        Get
            If _Detalhe_Mensagens_Nota Is Nothing Then _Detalhe_Mensagens_Nota = New Detalhes_Sub_Tabela(Of Mensagens_Nota)(Conexao, "Codigo", "Nome", "Ordem")
            Return _Detalhe_Mensagens_Nota
        End Get
    End Property

    Private _Detalhe_Classe_Imposto_Saida As Detalhes_Sub_Tabela(Of Classe_Imposto)

    ''' <summary>The tax class of the item's exits (tax tab).</summary>
    Public ReadOnly Property Detalhe_Classe_Imposto_Saida As Detalhes_Sub_Tabela(Of Classe_Imposto)
        Get
            If _Detalhe_Classe_Imposto_Saida Is Nothing Then _Detalhe_Classe_Imposto_Saida = New Detalhes_Sub_Tabela(Of Classe_Imposto)(Conexao, "Codigo", "Nome", "Ordem", 0, Function(C) C.Tipo_Operacao = "S" And C.Inativo = False)
            Return _Detalhe_Classe_Imposto_Saida
        End Get
    End Property

    Private _Detalhe_Classe_Imposto_Entrada As Detalhes_Sub_Tabela(Of Classe_Imposto)

    ''' <summary>The tax class of the item's entries (tax tab).</summary>
    Public ReadOnly Property Detalhe_Classe_Imposto_Entrada As Detalhes_Sub_Tabela(Of Classe_Imposto)
        Get
            If _Detalhe_Classe_Imposto_Entrada Is Nothing Then _Detalhe_Classe_Imposto_Entrada = New Detalhes_Sub_Tabela(Of Classe_Imposto)(Conexao, "Codigo", "Nome", "Ordem", 0, Function(C) C.Tipo_Operacao = "E" And C.Inativo = False)
            Return _Detalhe_Classe_Imposto_Entrada
        End Get
    End Property

    Private _Detalhe_NCM As Detalhes_Sub_Tabela(Of NCM)

    ''' <summary>The NCM of the item (tax tab).</summary>
    Public ReadOnly Property Detalhe_NCM As Detalhes_Sub_Tabela(Of NCM)
        Get
            If _Detalhe_NCM Is Nothing Then _Detalhe_NCM = New Detalhes_Sub_Tabela(Of NCM)(Conexao, "Codigo", "Nome", "Ordem")
            Return _Detalhe_NCM
        End Get
    End Property

    Private _Detalhe_NBS As Detalhes_Sub_Tabela(Of NBS)

    ''' <summary>The NBS of the service (tax tab).</summary>
    Public ReadOnly Property Detalhe_NBS As Detalhes_Sub_Tabela(Of NBS)
        Get
            If _Detalhe_NBS Is Nothing Then _Detalhe_NBS = New Detalhes_Sub_Tabela(Of NBS)(Conexao, "Codigo", "Nome", "Ordem")
            Return _Detalhe_NBS
        End Get
    End Property

    ''' <summary>Sets the tax tab's code fields (tax classes, NCM, NBS) from the item, e.g. when the tab opens for a new item.</summary>
    Public Sub Inicializa_Controlador_Aba_Impostos()
        If Linha Is Nothing Then Exit Sub
        Ler_Detalhe(Detalhe_Classe_Imposto_Saida, Linha.Ordem_Classe_Imposto_Saida)
        Ler_Detalhe(Detalhe_Classe_Imposto_Entrada, Linha.Ordem_Classe_Imposto_Entrada)
        Ler_Detalhe(Detalhe_NCM, Linha.Ordem_NCM)
        Ler_Detalhe(Detalhe_NBS, Linha.Ordem_NBS)
        For Each Nome In {"Detalhe_Classe_Imposto_Saida", "Detalhe_Classe_Imposto_Entrada", "Detalhe_NCM", "Detalhe_NBS"}
            Envia_Propriedade_Alterada(Nome)
        Next
    End Sub
#End Region

#Region "Leitura e gravação"
    Private _Tipo_Inicial As String = ""
    Private _Qtde_Estoque_Todas_Filiais As Decimal
    Private _Qtde_Estoque_Filial_Atual As Decimal

    ''' <summary>The kind (Tipo) the item had when read ("" for a new one): a change of kind is checked against it.</summary>
    Public ReadOnly Property Tipo_Inicial As String
        Get
            Return _Tipo_Inicial
        End Get
    End Property

    ''' <summary>The decimal places of the item's stock quantities.</summary>
    Public ReadOnly Property Casas_Decimais_Estoque As Integer
        Get
            Return If(Linha Is Nothing, 0, CInt(Linha.Qtde_Fracionada_Casas_Decimais))
        End Get
    End Property

    ''' <summary>The item's stock in every branch, as the register shows it.</summary>
    Public Property Qtde_Estoque_Todas_Filiais As Decimal
        Get
            Return _Qtde_Estoque_Todas_Filiais
        End Get
        Set(value As Decimal)
            SetProperty(_Qtde_Estoque_Todas_Filiais, value)
        End Set
    End Property

    ''' <summary>The item's stock in the current branch, as the register shows it.</summary>
    Public Property Qtde_Estoque_Filial_Atual As Decimal
        Get
            Return _Qtde_Estoque_Filial_Atual
        End Get
        Set(value As Decimal)
            SetProperty(_Qtde_Estoque_Filial_Atual, value)
        End Set
    End Property

    ''' <summary>Starts a new item, its code fields empty.</summary>
    Public Overrides Sub Nova_Linha()
        MyBase.Nova_Linha()
        _Tipo_Inicial = ""
        Envia_Propriedade_Detalhes(True)
    End Sub

    ''' <summary>
    ''' Starts a new item; Manter_Detalhes keeps the code fields chosen for the last one (class, group, tax classes ...),
    ''' for registering several items alike one after another.
    ''' </summary>
    Public Overloads Sub Nova_Linha(Manter_Detalhes As Boolean)
        If Not Manter_Detalhes OrElse Linha Is Nothing Then
            Nova_Linha()
            Exit Sub
        End If
        MyBase.Nova_Linha()
        _Tipo_Inicial = ""
        Detalhes_Para_Linha()
        Envia_Propriedade_Detalhes(False)
    End Sub

    ''' <summary>Reads the item of code Valor (of key Valor with Usar_Ordem).</summary>
    Public Overloads Function Acha1(Valor As Object, Usar_Ordem As Boolean) As Boolean
        If Valor Is Nothing Then Return False
        If Usar_Ordem Then
            If Not IsNumeric(Valor) Then Return False
            Dim Ordem = CInt(Valor)
            Return Acha1(Function(P) P.Ordem = Ordem, Nothing, True)
        End If
        Dim Codigo = Convert.ToString(Valor).Trim()
        If Codigo = "" Then Return False
        Return Acha1(Function(P) P.Codigo = Codigo, Nothing, True)
    End Function

    ''' <summary>Reads an item, with its code fields and the kind it has.</summary>
    Public Overrides Function Acha1(Condicao As Linq.Expressions.Expression(Of Func(Of Prod_Serv, Boolean)), Optional Incluir As String() = Nothing, Optional Novo_Contexto As Boolean = False) As Boolean
        Dim Achou = MyBase.Acha1(Condicao, Incluir, Novo_Contexto)
        _Tipo_Inicial = If(Achou, Linha.Tipo, "")
        If Achou Then Envia_Propriedade_Detalhes(True)
        Return Achou
    End Function

    ''' <summary>
    ''' Tells the screens the code fields changed; Ler_Da_Linha first sets them from the item's fields (after the item
    ''' was filled from elsewhere, e.g. copied from another).
    ''' </summary>
    Public Sub Envia_Propriedade_Detalhes(Ler_Da_Linha As Boolean)
        If Ler_Da_Linha AndAlso Linha IsNot Nothing Then
            Ler_Detalhe(Detalhe_Classe, Linha.Ordem_Classe)
            Ler_Detalhe(Detalhe_Subclasse, Linha.Ordem_Subclasse)
            Ler_Detalhe(Detalhe_Grupo, Linha.Ordem_Grupo)
            Ler_Detalhe(Detalhe_Familia, Linha.Ordem_Familia)
            Ler_Detalhe(Detalhe_Fabricante, Linha.Ordem_Fabricante)
            Ler_Detalhe(Detalhe_Moeda, Linha.Ordem_Moeda)
            Ler_Detalhe(Detalhe_Unidade_Venda, Linha.Ordem_Unidade_Venda)
            Ler_Detalhe(Detalhe_Pesquisa1, Linha.Ordem_Pesquisa1)
            Ler_Detalhe(Detalhe_Pesquisa2, Linha.Ordem_Pesquisa2)
            Ler_Detalhe(Detalhe_Pesquisa3, Linha.Ordem_Pesquisa3)
            Ler_Detalhe(Detalhe_Mensagens_Nota, Linha.Ordem_Mensagem_Nota)
            Inicializa_Controlador_Aba_Impostos()
        End If
        For Each Nome In {"Detalhe_Classe", "Detalhe_Subclasse", "Detalhe_Grupo", "Detalhe_Familia", "Detalhe_Fabricante", "Detalhe_Moeda",
                          "Detalhe_Unidade_Venda", "Detalhe_Pesquisa1", "Detalhe_Pesquisa2", "Detalhe_Pesquisa3", "Detalhe_Mensagens_Nota"}
            Envia_Propriedade_Alterada(Nome)
        Next
    End Sub

    Friend Shared Sub Ler_Detalhe(Detalhe As Detalhes_Sub_Tabela, Ordem As Integer)
        If Ordem = 0 Then Detalhe.Inicializar() Else Detalhe.Valor_Salvar = Ordem
    End Sub

    ''' <summary>Puts the code fields' choices and the sort key of the code into the item before it is written.</summary>
    Private Sub Detalhes_Para_Linha()
        Linha.Ordem_Classe = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Classe)
        Linha.Ordem_Subclasse = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Subclasse)
        Linha.Ordem_Grupo = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Grupo)
        Linha.Ordem_Familia = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Familia)
        Linha.Ordem_Fabricante = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Fabricante)
        Linha.Ordem_Moeda = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Moeda)
        Linha.Ordem_Unidade_Venda = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Unidade_Venda)
        Linha.Ordem_Pesquisa1 = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Pesquisa1)
        Linha.Ordem_Pesquisa2 = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Pesquisa2)
        Linha.Ordem_Pesquisa3 = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Pesquisa3)
        Linha.Ordem_Mensagem_Nota = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Mensagens_Nota)
        Linha.Ordem_Classe_Imposto_Saida = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Classe_Imposto_Saida)
        Linha.Ordem_Classe_Imposto_Entrada = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Classe_Imposto_Entrada)
        Linha.Ordem_NCM = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_NCM)
        Linha.Ordem_NBS = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_NBS)
        Linha.Codigo_Ordenacao = Gera_Ordenacao(Linha.Codigo)
    End Sub

    ''' <summary>
    ''' The sort key of a product code: a numeric code right-aligned with zeros (so 2 comes before 10), any other code
    ''' as it is.
    ''' </summary>
    Public Shared Function Gera_Ordenacao(Codigo As String) As String
        Dim Texto = If(Codigo, "").Trim()
        If Texto <> "" AndAlso Texto.Length <= 20 AndAlso Texto.All(Function(C) Char.IsDigit(C)) Then Return Texto.PadLeft(20, "0"c)
        Return Texto
    End Function

    ''' <summary>Gives a new item the next free numeric code.</summary>
    Public Sub Proximo_Codigo()
        If Linha Is Nothing Then Exit Sub
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Dim Codigo = Proximo_Codigo_Tabela.Calcular(Contexto, "Prod_Serv", 0, "Codigo", False, 0, "", "")
            If Codigo > 0 Then Linha.Codigo = Codigo.ToString()
        End Using
        Envia_Propriedade_Alterada("Linha")
    End Sub

    ''' <summary>Whether some movement moved the product in a fractional quantity (read on another thread).</summary>
    Public Function Existem_Movimentacoes_Fracionadas(Ordem_Prod_Serv As Integer) As Task(Of Boolean)
        Return Task.Run(Function()
                            Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
                                Return Contexto.Set(Of View_Movimento_Prod_Serv)().Any(Function(I) I.Ordem_Prod_Serv = Ordem_Prod_Serv AndAlso I.Quantidade <> Math.Truncate(I.Quantidade))
                            End Using
                        End Function)
    End Function

    ''' <summary>Runs a command the register gives on the database (e.g. switching a trigger of Prod_Serv off and on).</summary>
    Public Sub Executa_Comando(Comando As String)
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Contexto.Database.ExecuteSqlCommand(Comando)
        End Using
    End Sub
#End Region

#Region "Abas"
    Private _Controlador_Fracionamento As Classe_ProdServ_Fracionamento

    ''' <summary>The fractionings of the current product, read when first asked for it.</summary>
    Public ReadOnly Property Controlador_Fracionamento As Classe_ProdServ_Fracionamento
        Get
            Dim Ordem = If(Linha Is Nothing, 0, Linha.Ordem)
            If _Controlador_Fracionamento Is Nothing OrElse _Controlador_Fracionamento.Ordem_Prod_Serv <> Ordem Then
                _Controlador_Fracionamento = New Classe_ProdServ_Fracionamento(Ordem)
                If Ordem <> 0 Then _Controlador_Fracionamento.Pesquisar()
            End If
            Return _Controlador_Fracionamento
        End Get
    End Property

    Private _Controlador_Promocional As Classe_ProdServ_Promocional

    ''' <summary>The promotional prices of the current product, read when first asked for it.</summary>
    Public ReadOnly Property Controlador_Promocional As Classe_ProdServ_Promocional
        Get
            Dim Ordem = If(Linha Is Nothing, 0, Linha.Ordem)
            If _Controlador_Promocional Is Nothing OrElse _Controlador_Promocional.Ordem_Prod_Serv <> Ordem Then
                _Controlador_Promocional = New Classe_ProdServ_Promocional(Ordem)
                If Ordem <> 0 Then _Controlador_Promocional.Pesquisar()
            End If
            Return _Controlador_Promocional
        End Get
    End Property

    Private _Controlador_Fotos As Classe_ProdServ_Fotos

    ''' <summary>The pictures of the current product, read when first asked for them.</summary>
    Public ReadOnly Property Controlador_Fotos As Classe_ProdServ_Fotos
        Get
            Dim Ordem = If(Linha Is Nothing, 0, Linha.Ordem)
            If _Controlador_Fotos Is Nothing OrElse _Controlador_Fotos.Ordem_Prod_Serv <> Ordem Then
                _Controlador_Fotos = New Classe_ProdServ_Fotos(Ordem)
                If Ordem <> 0 Then _Controlador_Fotos.Pesquisar()
            End If
            Return _Controlador_Fotos
        End Get
    End Property

    Private _Controlador_Similares As Classe_ProdServ_Similares

    ''' <summary>The similar products of the current product, read when first asked for them.</summary>
    Public ReadOnly Property Controlador_Similares As Classe_ProdServ_Similares
        Get
            Dim Ordem = If(Linha Is Nothing, 0, Linha.Ordem)
            If _Controlador_Similares Is Nothing OrElse _Controlador_Similares.Ordem_Prod_Serv <> Ordem Then
                _Controlador_Similares = New Classe_ProdServ_Similares(Ordem)
                If Ordem <> 0 Then _Controlador_Similares.Pesquisar()
            End If
            Return _Controlador_Similares
        End Get
    End Property

    ''' <summary>
    ''' Reads again the content of a tab of the register (named after its panel: photos, promotions, fractioning, similar
    ''' products, minimum and ideal stock, price calculation, fiscal data; any other tab: the item's code fields) for the current item; False when there is no stored item.
    ''' </summary>
    Public Function Carregar_Conteudo_Abas(Nome_Aba As String) As Boolean
        If Linha Is Nothing OrElse Linha.Ordem = 0 Then Return False
        Dim Nome = If(Nome_Aba, "")
        If Nome.Contains("Foto") Then
            Controlador_Fotos.Pesquisar()
        ElseIf Nome.Contains("Promo") Then
            Controlador_Promocional.Pesquisar(True)
            Envia_Propriedade_Alterada("Controlador_Promocional")
        ElseIf Nome.Contains("Fracion") Then
            Controlador_Fracionamento.Pesquisar()
            Envia_Propriedade_Alterada("Controlador_Fracionamento")
        ElseIf Nome.Contains("Similar") Then
            Controlador_Similares.Pesquisar()
            Envia_Propriedade_Alterada("Controlador_Similares")
        ElseIf Nome.Contains("Estoque_Min") Then
            Controlador_Estoque.Pesquisar()
        ElseIf Nome.Contains("Calculo_Preco") Then
            Controlador_Custo.Carregar()
            Envia_Propriedade_Alterada("Controlador_Custo")
        ElseIf Nome.Contains("Fiscais") Then
            Controlador_Nat_Rec.Pesquisar()
            Envia_Propriedade_Alterada("Controlador_Nat_Rec")
        Else
            Envia_Propriedade_Detalhes(True)
        End If
        Return True
    End Function

    ''' <summary>
    ''' Raises Campo_Obrigatorio_Branco, under the name the register marks, for the first field the item lacks: the code,
    ''' the name and the kind, and in the Corporate edition (where the register offers the taxes of a new item) those the settings
    ''' require (OBRIGA_*): the tax classes of exit and entry, a product's NCM and a service's NBS.
    ''' </summary>
    Public Sub Validar()
        If String.IsNullOrWhiteSpace(Linha.Codigo) Then Throw New Campo_Obrigatorio_Branco("Codigo")
        If String.IsNullOrWhiteSpace(Linha.Nome) Then Throw New Campo_Obrigatorio_Branco("Nome")
        If String.IsNullOrWhiteSpace(Linha.Tipo) Then Throw New Campo_Obrigatorio_Branco("Tipo")
        If Not Ambiente.Seguranca.Habilita_Corporate Then Exit Sub
        Dim C = Configuracao, Servico = Linha.Tipo = "V"
        If C.OBRIGA_CLASSE_IMPOSTO_SAIDA AndAlso Linha.Ordem_Classe_Imposto_Saida = 0 Then Throw New Campo_Obrigatorio_Branco("Classe de Impostos de Saída")
        If C.OBRIGA_CLASSE_IMPOSTO_ENTRADA AndAlso Linha.Ordem_Classe_Imposto_Entrada = 0 Then Throw New Campo_Obrigatorio_Branco("Classe de Impostos de Entrada")
        If C.OBRIGA_NCM AndAlso Not Servico AndAlso Linha.Ordem_NCM = 0 Then Throw New Campo_Obrigatorio_Branco("NCM")
        If C.OBRIGA_NBS AndAlso Servico AndAlso Linha.Ordem_NBS = 0 Then Throw New Campo_Obrigatorio_Branco("NBS")
    End Sub

    ''' <summary>Writes the product (a new one with the day and the employee who registered it) with its code fields, its pictures, its similar products and the fractionings taken out of its tab.</summary>
    Public Overrides Sub Gravar_Linha()
        If Linha IsNot Nothing Then Detalhes_Para_Linha()
        If Linha IsNot Nothing Then Validar()
        If Linha IsNot Nothing AndAlso Linha.Ordem = 0 Then
            Linha.Data_Cadastro = Date.Now
            If Ambiente.Usuario_Atual.Instancia IsNot Nothing Then Linha.Ordem_Funcionario_Cadastro = Ambiente.Usuario_Atual.Instancia.Ordem
        End If
        MyBase.Gravar_Linha()
        _Tipo_Inicial = Linha.Tipo
        If _Controlador_Fracionamento IsNot Nothing AndAlso _Controlador_Fracionamento.Ordem_Prod_Serv = Linha.Ordem Then _Controlador_Fracionamento.Gravar_Lista()
        If _Controlador_Similares IsNot Nothing AndAlso (_Controlador_Similares.Ordem_Prod_Serv = 0 OrElse _Controlador_Similares.Ordem_Prod_Serv = Linha.Ordem) Then
            _Controlador_Similares.Ordem_Prod_Serv = Linha.Ordem
            _Controlador_Similares.Gravar_Lista()
        End If
        If _Controlador_Fotos IsNot Nothing AndAlso (_Controlador_Fotos.Ordem_Prod_Serv = 0 OrElse _Controlador_Fotos.Ordem_Prod_Serv = Linha.Ordem) Then
            _Controlador_Fotos.Ordem_Prod_Serv = Linha.Ordem
            _Controlador_Fotos.Gravar_Fotos()
        End If
        If _Controlador_Estoque IsNot Nothing AndAlso (_Controlador_Estoque.Ordem_Prod_Serv = 0 OrElse _Controlador_Estoque.Ordem_Prod_Serv = Linha.Ordem) Then
            _Controlador_Estoque.Gravar(Linha.Ordem)
        End If
        If _Controlador_Fornecedor IsNot Nothing AndAlso (_Controlador_Fornecedor.Ordem_Prod_Serv = 0 OrElse _Controlador_Fornecedor.Ordem_Prod_Serv = Linha.Ordem) Then
            _Controlador_Fornecedor.Gravar(Linha.Ordem)
        End If
        If _Controlador_Custo IsNot Nothing AndAlso (_Controlador_Custo.Ordem_Prod_Serv = 0 OrElse _Controlador_Custo.Ordem_Prod_Serv = Linha.Ordem) Then
            _Controlador_Custo.Gravar(Linha.Ordem)
        End If
        If _Controlador_Nat_Rec IsNot Nothing AndAlso (_Controlador_Nat_Rec.Ordem_Prod_Serv = 0 OrElse _Controlador_Nat_Rec.Ordem_Prod_Serv = Linha.Ordem) Then
            _Controlador_Nat_Rec.Gravar(Linha.Ordem)
        End If
    End Sub
#End Region

#Region "Sub-controladores"
    Private _Controlador_Precos As Classe_ProdServ_Precos

    ''' <summary>The prices of the current product in each price table (listed by its Pesquisar).</summary>
    Public ReadOnly Property Controlador_Precos As Classe_ProdServ_Precos
        Get
            Dim Ordem = If(Linha Is Nothing, 0, Linha.Ordem)
            If _Controlador_Precos Is Nothing OrElse _Controlador_Precos.Ordem_Prod_Serv <> Ordem Then
                _Controlador_Precos = New Classe_ProdServ_Precos(Ordem)
                AddHandler _Controlador_Precos.PropertyChanged, Sub(S, E) If E.PropertyName = "Lista" Then Envia_Propriedade_Alterada("View_Prod_Serv_Altera_Precos")
            End If
            Return _Controlador_Precos
        End Get
    End Property

    ''' <summary>The rows of the prices tab: the list of Controlador_Precos (the tab is told each time Controlador_Precos lists them anew).</summary>
    Public ReadOnly Property View_Prod_Serv_Altera_Precos As IList
        Get
            Return Controlador_Precos.Lista
        End Get
    End Property

    ''' <summary>The batches of the current product (the batches screen); Inicializa_Lote starts it again.</summary>
    Public ReadOnly Property Controlador_Lotes As Classe_ProdServ_Lotes

    Public Sub Inicializa_Lote()
        _Controlador_Lotes = New Classe_ProdServ_Lotes(If(Linha Is Nothing, 0, Linha.Ordem))
    End Sub

    ''' <summary>The serial numbers of the current product (the series screen); Inicializa_Serie starts it again.</summary>
    Public ReadOnly Property Controlador_Series As Classe_ProdServ_Series

    Public Sub Inicializa_Serie()
        _Controlador_Series = New Classe_ProdServ_Series(If(Linha Is Nothing, 0, Linha.Ordem))
    End Sub

    ''' <summary>Whether the current product's stock was started (a movement effected it): its kind no longer changes.</summary>
    Public ReadOnly Property Estoque_Ja_Iniciado As Boolean
        Get
            Return Linha IsNot Nothing AndAlso Linha.Ordem <> 0 AndAlso Classe_ProdServ_Estoque.Estoque_Inicializado(Linha.Ordem)
        End Get
    End Property

    ''' <summary>Whether a grid item (size and colour) of another product already uses the code.</summary>
    Public Function Pesquisar_Codigo_Prod_Repitido_Na_Grade(Codigo As String) As Boolean
        Dim Texto = If(Codigo, "").Trim()
        If Texto = "" Then Return False
        Dim Ordem As Integer? = If(Linha Is Nothing, 0, Linha.Ordem)
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Return Contexto.Set(Of Prod_Serv_Grade)().Any(Function(G) G.Codigo = Texto AndAlso G.Ordem_Prod_Serv <> Ordem)
        End Using
    End Function

    ''' <summary>The sizes-and-colours grid of the current product (the grid screen); Inicializa_Grade reads it again.</summary>
    Public ReadOnly Property Controlador_Grade As Classe_ProdServ_Grade

    Public Sub Inicializa_Grade()
        _Controlador_Grade = New Classe_ProdServ_Grade(If(Linha Is Nothing, 0, Linha.Ordem), True)
    End Sub

    ''' <summary>The initial stock of the current product (the initial stock screen sets it when it opens).</summary>
    Public Property Controlador_Estoque_Inicial As Classe_ProdServ_Estoque_Inicial

    ''' <summary>The last movements of the current product (the last movements screen sets it for the product shown).</summary>
    Public Property Controlador_Ultimas_Movimentacoes As Classe_ProdServ_Ultimas_Movimentacoes

    Private _Controlador_Estoque As Classe_ProdServ_Estoque_Min_Ideal

    ''' <summary>The minimum and ideal stock of the current product per branch (stock tab), read when its tab opens and written with it.</summary>
    Public ReadOnly Property Controlador_Estoque As Classe_ProdServ_Estoque_Min_Ideal
        Get
            Dim Ordem = If(Linha Is Nothing, 0, Linha.Ordem)
            If _Controlador_Estoque Is Nothing OrElse _Controlador_Estoque.Ordem_Prod_Serv <> Ordem Then _Controlador_Estoque = New Classe_ProdServ_Estoque_Min_Ideal(Ordem)
            Return _Controlador_Estoque
        End Get
    End Property

    Private _Controlador_Fornecedor As Classe_ProdServ_Fornecedores

    ''' <summary>The suppliers of the current product, read when first asked for them and written with it.</summary>
    Public ReadOnly Property Controlador_Fornecedor As Classe_ProdServ_Fornecedores
        Get
            Dim Ordem = If(Linha Is Nothing, 0, Linha.Ordem)
            If _Controlador_Fornecedor Is Nothing OrElse _Controlador_Fornecedor.Ordem_Prod_Serv <> Ordem Then _Controlador_Fornecedor = New Classe_ProdServ_Fornecedores(Ordem)
            Return _Controlador_Fornecedor
        End Get
    End Property
#End Region

#Region "Preco"
    ''' <summary>
    ''' Finds the product's price in the price table into Controlador_Precos.Preco_Buscado: with Considerar_Promocao, the
    ''' price of a promotion of the table in the current branch running today wins (of several, the one launched last).
    ''' Exigir_Preco: a product without a price in the table is refused.
    ''' </summary>
    Public Sub Buscar_Preco(Ordem_Prod_Serv As Integer, Ordem_Tabela_Preco As Integer, Optional Considerar_Promocao As Boolean = False, Optional Exigir_Preco As Boolean = False)
        Dim Preco As Decimal? = Nothing
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            If Considerar_Promocao Then
                Dim Filial = Ordem_Filial_Atual()
                Dim Hoje = Date.Today
                Preco = Contexto.Set(Of Prod_Serv_Promocao)().Where(Function(P) P.Ordem_Prod_Serv = Ordem_Prod_Serv AndAlso P.Ordem_Tabela_Preco = Ordem_Tabela_Preco AndAlso P.Ordem_Filial = Filial AndAlso
                                                                         (P.Data_Inicial Is Nothing OrElse P.Data_Inicial <= Hoje) AndAlso (P.Data_Final Is Nothing OrElse P.Data_Final >= Hoje)).
                                                                OrderByDescending(Function(P) P.Ordem).Select(Function(P) CType(P.Preco, Decimal?)).FirstOrDefault()
            End If
            Controlador_Precos.Preco_Promocional = Preco.HasValue
            If Not Preco.HasValue Then
                Preco = Contexto.Set(Of Prod_Serv_Precos)().Where(Function(P) P.Ordem_Prod_Serv = Ordem_Prod_Serv AndAlso P.Ordem_Tabela_Preco = Ordem_Tabela_Preco).
                                                           Select(Function(P) CType(P.Preco, Decimal?)).FirstOrDefault()
            End If
        End Using
        If Exigir_Preco AndAlso Not Preco.HasValue Then Throw New Exception("O produto não tem preço na tabela de preço informada.")
        Controlador_Precos.Preco_Buscado = Preco.GetValueOrDefault()
    End Sub

    ''' <summary>
    ''' Whether the register works with the normal manufacture of the industry: the Corporate edition with the industry
    ''' tab allowed to the user (a composite product is then made of its components when it moves).
    ''' </summary>
    Public ReadOnly Property Ind_Fab_Normal As Boolean
        Get
            Return Ambiente.Seguranca.Habilita_Corporate AndAlso Controlador_Permissoes.ABA_INDUSTRIA
        End Get
    End Property
#End Region

#Region "Custo e natureza da receita"
    Private _Controlador_Custo As Classe_Prod_Serv_Assistente_Custo

    ''' <summary>The cost assistant of the current product (price calculation tab), read when first asked for it and written with it.</summary>
    Public ReadOnly Property Controlador_Custo As Classe_Prod_Serv_Assistente_Custo
        Get
            Dim Ordem = If(Linha Is Nothing, 0, Linha.Ordem)
            If _Controlador_Custo Is Nothing OrElse _Controlador_Custo.Ordem_Prod_Serv <> Ordem Then _Controlador_Custo = New Classe_Prod_Serv_Assistente_Custo(Ordem)
            _Controlador_Custo.Produto = Linha
            Return _Controlador_Custo
        End Get
    End Property

    Private _Controlador_Nat_Rec As Classe_ProdServ_Nat_Rec

    ''' <summary>The codes of the nature of revenue of the current product (fiscal data tab), listed when its tab opens and written with it.</summary>
    Public ReadOnly Property Controlador_Nat_Rec As Classe_ProdServ_Nat_Rec
        Get
            Dim Ordem = If(Linha Is Nothing, 0, Linha.Ordem)
            If _Controlador_Nat_Rec Is Nothing OrElse _Controlador_Nat_Rec.Ordem_Prod_Serv <> Ordem Then _Controlador_Nat_Rec = New Classe_ProdServ_Nat_Rec(Ordem)
            Return _Controlador_Nat_Rec
        End Get
    End Property

    ''' <summary>
    ''' Copies the current product's codes of the nature of revenue to every other product (run by the screen's Aguarda
    ''' on another thread, which shows the progress; Espera: a wait overlay of the caller that shows it too).
    ''' </summary>
    Public Sub Copiar_Todos_Codigo_Natureza_Receita(Aguarda As S9_Funcoes.Aguarda_Processo, Espera As S9_Funcoes.Espera_Circular)
        Dim Ordem = If(Linha Is Nothing, 0, Linha.Ordem)
        Dim Destinos As List(Of Integer)
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Destinos = Contexto.Set(Of Prod_Serv)().Where(Function(P) P.Ordem <> Ordem).Select(Function(P) P.Ordem).ToList()
        End Using
        Controlador_Nat_Rec.Copiar_Para(Destinos, Sub(Feitos, Total)
                                                      Dim Texto = "Copiando códigos de natureza da receita: " & Feitos & " de " & Total
                                                      If Aguarda IsNot Nothing Then Aguarda.Informar(Texto)
                                                      If Espera IsNot Nothing Then Espera.Dispatcher.BeginInvoke(Sub() Espera.Mensagem.Text = Texto)
                                                  End Sub)
    End Sub
#End Region

#Region "Edicoes"
    ''' <summary>The editions of the current product (editions screen); Inicializa_Edicao starts it again.</summary>
    Public ReadOnly Property Controlador_Edicoes As Classe_ProdServ_Edicoes

    ''' <summary>Starts the editions of the product again, to be written with the other open dialogs (ctx_S9_Dialogo_Centralizado).</summary>
    Public Sub Inicializa_Edicao()
        If _Controlador_Edicoes IsNot Nothing Then S9_Funcoes.ctx_S9_Dialogo_Centralizado.Retirar(_Controlador_Edicoes)
        _Controlador_Edicoes = New Classe_ProdServ_Edicoes
        S9_Funcoes.ctx_S9_Dialogo_Centralizado.Registrar(_Controlador_Edicoes)
    End Sub
#End Region

#Region "Faixas de quantidade"
    Private _Controlador_Precos_Faixa_Qtde As Classe_ProdServ_Precos_Faixa_Qtde

    ''' <summary>The prices by quantity range of the current product (the quantity range tab).</summary>
    Public ReadOnly Property Controlador_Precos_Faixa_Qtde As Classe_ProdServ_Precos_Faixa_Qtde
        Get
            Dim Ordem = If(Linha Is Nothing, 0, Linha.Ordem)
            If _Controlador_Precos_Faixa_Qtde Is Nothing OrElse _Controlador_Precos_Faixa_Qtde.Ordem_Prod_Serv <> Ordem Then _Controlador_Precos_Faixa_Qtde = New Classe_ProdServ_Precos_Faixa_Qtde(Ordem)
            Return _Controlador_Precos_Faixa_Qtde
        End Get
    End Property

    ''' <summary>
    ''' The unit price of the current product for a quantity sold, from its quantity ranges; a product with no range
    ''' keeps the price of its first price table.
    ''' </summary>
    Public Function Busca_Um_Preco_Faixa_Qtde(Quantidade As Decimal) As Decimal
        Dim Ordem = If(Linha Is Nothing, 0, Linha.Ordem)
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Dim Faixas = Contexto.Set(Of Prod_Serv_Preco_Faixa_Qtde)().AsNoTracking().Where(Function(F) F.Ordem_Prod_Serv = Ordem).ToList()
            Dim Preco = Classe_ProdServ_Precos_Faixa_Qtde.Preco_Da_Quantidade(Faixas, Quantidade)
            If Preco.HasValue Then Return Preco.Value
            Return Contexto.Set(Of Prod_Serv_Precos)().Where(Function(P) P.Ordem_Prod_Serv = Ordem).OrderBy(Function(P) P.Ordem_Tabela_Preco).Select(Function(P) P.Preco).FirstOrDefault()
        End Using
    End Function
#End Region

End Class
