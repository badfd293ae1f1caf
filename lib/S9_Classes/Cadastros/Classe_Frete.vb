Imports System.Data.Entity
Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' What the controllers of the freight registers share (table Frete, one kind of transport each:
''' Tipo_Transporte, "T" carriers or "P" own fleet): the search within Controlador_Frete_Filtro, the
''' prices per state (Controlador_Frete_Estado), code and name checks, the next free code, and
''' deleting a freight with its prices.
''' </summary>
Public MustInherit Class Classe_Frete
    Inherits S9Classe_Dados(Of Frete)
    Implements IClasse_Dados_Busca_Simples

    ''' <summary>The 27 states (UF) a freight has prices for.</summary>
    Public Shared ReadOnly Estados_Brasil As String() = S9_Ambiente.Ambiente.Estados_Brasil

    Private ReadOnly _Nome_Tela_Filtro As String
    Private ReadOnly _Usar_Filtro_Gravado As Boolean
    Private _Texto_Pesquisa As String = ""

    ''' <summary>
    ''' Nome_Tela_Filtro: the name the search filters are kept under. Usar_Filtro_Gravado: the search
    ''' starts from the user's stored filters; otherwise from the defaults (active rows).
    ''' </summary>
    Protected Sub New(Nome_Tela_Filtro As String, Usar_Filtro_Gravado As Boolean)
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
        _Nome_Tela_Filtro = Nome_Tela_Filtro
        _Usar_Filtro_Gravado = Usar_Filtro_Gravado
    End Sub

    ''' <summary>The code of the kind of transport of the register (Frete.Tipo_Transporte).</summary>
    Public MustOverride ReadOnly Property Tipo_Transporte As String

    Private _Controlador_Frete_Filtro As Classe_Frete_Filtro

    ''' <summary>The filters of the search (read on first use).</summary>
    Public ReadOnly Property Controlador_Frete_Filtro As Classe_Frete_Filtro
        Get
            If _Controlador_Frete_Filtro Is Nothing Then _Controlador_Frete_Filtro = New Classe_Frete_Filtro(_Nome_Tela_Filtro, _Usar_Filtro_Gravado)
            Return _Controlador_Frete_Filtro
        End Get
    End Property

    Private _Controlador_Frete_Estado As Classe_Frete_Estado

    ''' <summary>The prices per state of the row.</summary>
    Public ReadOnly Property Controlador_Frete_Estado As Classe_Frete_Estado
        Get
            If _Controlador_Frete_Estado Is Nothing Then _Controlador_Frete_Estado = New Classe_Frete_Estado(Me)
            Return _Controlador_Frete_Estado
        End Get
    End Property

    ''' <summary>The states of the row, in state order.</summary>
    Public ReadOnly Property Frete_Estado As List(Of Frete_Estado)
        Get
            If Linha Is Nothing Then Return New List(Of Frete_Estado)
            Return Linha.Frete_Estado.OrderBy(Function(E) E.Estado).ToList()
        End Get
    End Property

    ''' <summary>Tells the screens that the row and its states changed.</summary>
    Protected Sub Envia_Linha_Alterada()
        Envia_Propriedade_Alterada("Linha")
        Envia_Propriedade_Alterada("Frete_Estado")
        Controlador_Frete_Estado.Estado_Selecionado = Frete_Estado.FirstOrDefault()
    End Sub

#Region "Pesquisa"
    ''' <summary>Searches the rows whose name or code holds the text, within the filters.</summary>
    Public Overloads Sub Pesquisar(Texto As String) Implements IClasse_Dados_Busca_Simples.Pesquisar
        _Texto_Pesquisa = If(Texto, "").Trim()
        If Controlador_Frete_Filtro.Registros_Pagina > 0 Then Qtde_Por_Pagina = Controlador_Frete_Filtro.Registros_Pagina
        MyBase.Pesquisar()
    End Sub

    ''' <summary>The rows of the register's kind that hold the text and meet the filters, as the search lists them.</summary>
    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Dim Fretes = Filtrar(Contexto_Pesquisa.Set(Of Frete)().AsNoTracking(), Tipo_Transporte, _Texto_Pesquisa, Controlador_Frete_Filtro.Filtra_Ativo_Inativo, Controlador_Frete_Filtro.Inativo, Controlador_Frete_Filtro.Buscar_Apenas_Pelo_Inicio).ToList()
        Return Linhas_Pesquisa(Contexto_Pesquisa, Fretes).AsQueryable()
    End Function

    ''' <summary>The rows of the search, built from the freights found.</summary>
    Protected MustOverride Function Linhas_Pesquisa(Contexto_Pesquisa As S9DbContext, Fretes As List(Of Frete)) As IEnumerable

    ''' <summary>
    ''' The freights of kind Tipo whose name holds Texto (or starts with it) or whose code is Texto;
    ''' with Filtra_Ativo only the inactive (Inativo) or only the active ones; in name order.
    ''' </summary>
    Public Shared Function Filtrar(Consulta As IQueryable(Of Frete), Tipo As String, Texto As String, Filtra_Ativo As Boolean, Inativo As Boolean, Pelo_Inicio As Boolean) As IQueryable(Of Frete)
        Consulta = Consulta.Where(Function(F) F.Tipo_Transporte = Tipo)
        If Filtra_Ativo Then Consulta = Consulta.Where(Function(F) F.Inativo = Inativo)
        Texto = If(Texto, "").Trim()
        If Texto <> "" Then
            If Pelo_Inicio Then
                Consulta = Consulta.Where(Function(F) F.Nome.StartsWith(Texto) OrElse F.Codigo = Texto)
            Else
                Consulta = Consulta.Where(Function(F) F.Nome.Contains(Texto) OrElse F.Codigo = Texto)
            End If
        End If
        Return Consulta.OrderBy(Function(F) F.Nome).ThenBy(Function(F) F.Ordem)
    End Function
#End Region

#Region "Linha"
    ''' <summary>A new freight of the register's kind, active, with no code yet.</summary>
    Public Overrides Sub Nova_Linha()
        MyBase.Nova_Linha()
        Linha.Tipo_Transporte = Tipo_Transporte
        Linha.Codigo = ""
    End Sub

    ''' <summary>
    ''' Reads the freight of the register's kind of code Valor (of key Valor with Usar_Ordem), with
    ''' its prices per state. Returns False when there is none.
    ''' </summary>
    Public Overloads Function Acha1(Valor As Object, Optional Usar_Ordem As Boolean = False, Optional Novo_Contexto As Boolean = True) As Boolean
        Dim Tipo = Tipo_Transporte
        Dim Achou As Boolean
        If Usar_Ordem Then
            Dim Ordem As Integer
            If Not Integer.TryParse(Convert.ToString(Valor), Ordem) OrElse Ordem = 0 Then Return False
            Achou = Acha1(Function(F) F.Ordem = Ordem AndAlso F.Tipo_Transporte = Tipo, {"Frete_Estado.Frete_Peso"}, Novo_Contexto)
        Else
            Dim Codigo = Convert.ToString(Valor).Trim()
            If Codigo = "" OrElse Codigo = "0" Then Return False
            Achou = Acha1_Codigo(Function(F) F.Codigo = Codigo AndAlso F.Tipo_Transporte = Tipo, {"Frete_Estado.Frete_Peso"}, Novo_Contexto)
        End If
        Return Achou
    End Function

    ''' <summary>Whether another freight of the register's kind uses the code (the row itself left out).</summary>
    Public Function Busca_Codigo_Repetido(Codigo As Object) As Boolean
        Dim Texto_Codigo = Convert.ToString(Codigo).Trim()
        If Texto_Codigo = "" Then Return False
        Dim Tipo = Tipo_Transporte
        Dim Ordem_Atual = If(Linha Is Nothing, 0, Linha.Ordem)
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Return Contexto.Set(Of Frete)().Any(Function(F) F.Codigo = Texto_Codigo AndAlso F.Tipo_Transporte = Tipo AndAlso F.Ordem <> Ordem_Atual)
        End Using
    End Function

    ''' <summary>The code of another freight of the register's kind named Nome (0 when none is).</summary>
    Public Function Busca_Nome_Repetido(Nome As String) As Long
        Nome = If(Nome, "").Trim()
        If Nome = "" Then Return 0
        Dim Tipo = Tipo_Transporte
        Dim Ordem_Atual = If(Linha Is Nothing, 0, Linha.Ordem)
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Dim Outro = Contexto.Set(Of Frete)().AsNoTracking().FirstOrDefault(Function(F) F.Nome = Nome AndAlso F.Tipo_Transporte = Tipo AndAlso F.Ordem <> Ordem_Atual)
            If Outro Is Nothing Then Return 0
            Dim Codigo As Long
            Long.TryParse(Outro.Codigo, Codigo)
            Return Codigo
        End Using
    End Function

    ''' <summary>Gives the row the next free code of the freights of kind Tipo (the greatest numeric code plus one).</summary>
    Public Sub Proximo_Codigo(Tipo As String)
        Dim Codigos As List(Of String)
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Codigos = Contexto.Set(Of Frete)().Where(Function(F) F.Tipo_Transporte = Tipo).Select(Function(F) F.Codigo).ToList()
        End Using
        Linha.Codigo = Proximo_Codigo_Livre(Codigos).ToString()
    End Sub

    ''' <summary>The greatest numeric code of the list plus one (1 when there is none).</summary>
    Public Shared Function Proximo_Codigo_Livre(Codigos As IEnumerable(Of String)) As Long
        Dim Maior As Long = 0
        For Each Codigo In Codigos
            Dim Valor As Long
            If Long.TryParse(Codigo, Valor) AndAlso Valor > Maior Then Maior = Valor
        Next
        Return Maior + 1
    End Function

    ''' <summary>
    ''' Takes Item out of the row's collection Colecao; a stored one is deleted (with its own weight
    ''' ranges) when the row is saved.
    ''' </summary>
    Public Sub Apagar_Linha_Filho(Of T As Class)(Colecao As ICollection(Of T), Item As T)
        If Item Is Nothing Then Exit Sub
        Colecao.Remove(Item)
        Dim Estado = TryCast(Item, Frete_Estado)
        If Estado IsNot Nothing Then
            For Each Peso In Estado.Frete_Peso.ToList()
                Apagar_Linha_Filho(Estado.Frete_Peso, Peso)
            Next
        End If
        Dim Entrada = Contexto_Linha.Entry(Item)
        If Entrada.State = EntityState.Added Then
            Entrada.State = EntityState.Detached
        ElseIf Entrada.State <> EntityState.Detached Then
            Entrada.State = EntityState.Deleted
        End If
        Envia_Propriedade_Alterada("Frete_Estado")
    End Sub

    ''' <summary>
    ''' Throws Campo_Obrigatorio_Branco without a code or name, Campo_Incorreto when another freight
    ''' of the kind has the code; then writes the row with its prices.
    ''' </summary>
    Public Overrides Sub Gravar_Linha()
        If String.IsNullOrWhiteSpace(Linha.Codigo) OrElse Linha.Codigo.Trim() = "0" Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco("Código")
        If String.IsNullOrWhiteSpace(Linha.Nome) Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco("Nome")
        Linha.Codigo = Linha.Codigo.Trim()
        If Busca_Codigo_Repetido(Linha.Codigo) Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Incorreto("Código", "O código " & Linha.Codigo & " já está em uso.")
        Linha.Tipo_Transporte = Tipo_Transporte
        MyBase.Gravar_Linha()
    End Sub

    ''' <summary>Deletes the row with its prices per state.</summary>
    Public Overrides Sub Apagar_Linha()
        If Linha IsNot Nothing AndAlso Not Linha_Nova Then
            For Each Estado In Linha.Frete_Estado.ToList()
                Apagar_Linha_Filho(Linha.Frete_Estado, Estado)
            Next
        End If
        MyBase.Apagar_Linha()
    End Sub
#End Region

End Class
