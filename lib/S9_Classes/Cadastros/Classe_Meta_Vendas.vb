Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

''' <summary>
''' Controller of the sales goals (table Meta_Venda): a goal of a branch for a period, with the goal
''' of each employee (Controlador_Meta_Funcionario). Searched by description within the filters
''' (Controlador_Filtro), read by key or by branch and period; its employee goals can be raised or
''' lowered together (Controlador_Editar) or copied from another goal.
''' </summary>
Public Class Classe_Meta_Vendas
    Inherits S9Classe_Dados(Of Meta_Venda)
    Implements IClasse_Dados_Busca_Simples

    Private ReadOnly _Carregar_Metas_Funcionarios As Boolean
    Private _Texto_Pesquisa As String = ""

    ''' <summary>Carregar_Metas_Funcionarios: reading a goal also lists its employee goals (not for a search of goals to copy).</summary>
    Public Sub New(Optional Carregar_Metas_Funcionarios As Boolean = True)
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
        _Carregar_Metas_Funcionarios = Carregar_Metas_Funcionarios
    End Sub

#Region "Controladores"
    Private _Controlador_Filtro As Classe_Configuracoes_Filtros_Meta_Vendas
    Private _Controlador_Meta_Funcionario As Classe_Meta_Funcionarios
    Private _Controlador_Editar As Classe_Meta_Vendas_Editar

    Public ReadOnly Property Controlador_Filtro As Classe_Configuracoes_Filtros_Meta_Vendas
        Get
            If _Controlador_Filtro Is Nothing Then _Controlador_Filtro = New Classe_Configuracoes_Filtros_Meta_Vendas(True)
            Return _Controlador_Filtro
        End Get
    End Property

    ''' <summary>The goals of the employees within the goal read.</summary>
    Public ReadOnly Property Controlador_Meta_Funcionario As Classe_Meta_Funcionarios
        Get
            If _Controlador_Meta_Funcionario Is Nothing Then _Controlador_Meta_Funcionario = New Classe_Meta_Funcionarios
            Return _Controlador_Meta_Funcionario
        End Get
    End Property

    ''' <summary>The change to apply to every employee goal (Reajustar_ValorMeta).</summary>
    Public ReadOnly Property Controlador_Editar As Classe_Meta_Vendas_Editar
        Get
            If _Controlador_Editar Is Nothing Then _Controlador_Editar = New Classe_Meta_Vendas_Editar
            Return _Controlador_Editar
        End Get
    End Property
#End Region

#Region "Estado da tela"
    Private _HabilitaBotoesFuncionario As Boolean
    Private _HabilitaBotaoCopiar As Boolean

    ''' <summary>Employee goals can be added (the goal is saved).</summary>
    Public Property HabilitaBotoesFuncionario As Boolean
        Get
            Return _HabilitaBotoesFuncionario
        End Get
        Set(value As Boolean)
            _HabilitaBotoesFuncionario = value
            Envia_Propriedade_Alterada("HabilitaBotoesFuncionario")
        End Set
    End Property

    ''' <summary>Employee goals can be copied from another goal (the goal is saved).</summary>
    Public Property HabilitaBotaoCopiar As Boolean
        Get
            Return _HabilitaBotaoCopiar
        End Get
        Set(value As Boolean)
            _HabilitaBotaoCopiar = value
            Envia_Propriedade_Alterada("HabilitaBotaoCopiar")
        End Set
    End Property

    ''' <summary>There is a goal being edited.</summary>
    Public ReadOnly Property HabilitaCamposEdicao As Boolean
        Get
            Return Linha IsNot Nothing
        End Get
    End Property

    Private Sub Atualizar_Estado()
        Dim Gravada = Linha IsNot Nothing AndAlso Linha.Ordem <> 0
        HabilitaBotoesFuncionario = Gravada
        HabilitaBotaoCopiar = Gravada
        Envia_Propriedade_Alterada("HabilitaCamposEdicao")
        Envia_Propriedade_Alterada("Periodo_Inicio")
        Envia_Propriedade_Alterada("Periodo_Fim")
    End Sub
#End Region

#Region "Pesquisa"
    ''' <summary>A goal the searches leave out (the one being copied into).</summary>
    Public Property Ordem_Meta_Ignorar As Integer

    ''' <summary>Searches the goals whose description holds the text, within the filters.</summary>
    Public Overloads Sub Pesquisar(Texto As String) Implements IClasse_Dados_Busca_Simples.Pesquisar
        _Texto_Pesquisa = If(Texto, "").Trim()
        If Controlador_Filtro.Registros_Pagina > 0 Then Qtde_Por_Pagina = Controlador_Filtro.Registros_Pagina
        MyBase.Pesquisar()
    End Sub

    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Dim Consulta = Contexto_Pesquisa.Set(Of Meta_Venda)().AsQueryable()
        Dim Ignorar = Ordem_Meta_Ignorar
        If Ignorar <> 0 Then Consulta = Consulta.Where(Function(M) M.Ordem <> Ignorar)
        Dim Filial = CInt(If(Controlador_Filtro.Detalhe_Filial_Filtro.Valor_Salvar, 0))
        If Filial <> 0 Then Consulta = Consulta.Where(Function(M) M.Ordem_Filial = Filial)
        Dim Texto = _Texto_Pesquisa
        If Texto <> "" Then Consulta = Consulta.Where(Function(M) M.Descricao.Contains(Texto))
        Return Consulta.OrderByDescending(Function(M) M.Periodo_Inicio).ThenBy(Function(M) M.Descricao)
    End Function
#End Region

#Region "Linha"
    Private _Detalhe_Filial As Detalhes_Sub_Tabela(Of Filiais)

    ''' <summary>The branch of the goal (Linha.Ordem_Filial).</summary>
    Public ReadOnly Property Detalhe_Filial As Detalhes_Sub_Tabela(Of Filiais)
        Get
            If _Detalhe_Filial Is Nothing Then
                _Detalhe_Filial = New Detalhes_Sub_Tabela(Of Filiais)(Conexao, "Codigo", "Nome", "Ordem")
                AddHandler _Detalhe_Filial.Valor_SalvarChanged, Sub() If Linha IsNot Nothing Then Linha.Ordem_Filial = CInt(If(_Detalhe_Filial.Valor_Salvar, 0))
            End If
            Return _Detalhe_Filial
        End Get
    End Property

    ''' <summary>The first day of the goal's period (Nothing: not given yet).</summary>
    Public Property Periodo_Inicio As Date?
        Get
            If Linha Is Nothing OrElse Linha.Periodo_Inicio = Date.MinValue Then Return Nothing
            Return Linha.Periodo_Inicio
        End Get
        Set(value As Date?)
            If Linha IsNot Nothing Then Linha.Periodo_Inicio = If(value.HasValue, value.Value.Date, Date.MinValue)
            Envia_Propriedade_Alterada("Periodo_Inicio")
        End Set
    End Property

    ''' <summary>The last day of the goal's period (Nothing: not given yet).</summary>
    Public Property Periodo_Fim As Date?
        Get
            If Linha Is Nothing OrElse Linha.Periodo_Fim = Date.MinValue Then Return Nothing
            Return Linha.Periodo_Fim
        End Get
        Set(value As Date?)
            If Linha IsNot Nothing Then Linha.Periodo_Fim = If(value.HasValue, value.Value.Date, Date.MinValue)
            Envia_Propriedade_Alterada("Periodo_Fim")
        End Set
    End Property

    ''' <summary>A new goal of the current branch, with no period nor employee goals yet.</summary>
    Public Overrides Sub Nova_Linha()
        MyBase.Nova_Linha()
        Detalhe_Filial.Valor_Salvar = Ambiente.Filial_Atual.Instancia.Ordem
        Linha.Ordem_Filial = CInt(Ambiente.Filial_Atual.Instancia.Ordem)
        If _Carregar_Metas_Funcionarios Then Controlador_Meta_Funcionario.Pesquisar(0)
        Atualizar_Estado()
    End Sub

    ''' <summary>
    ''' Reads the goal of key Valor (Usar_Ordem), or that of the branch Valor for exactly the period
    ''' Inicio..Fim, with its employee goals.
    ''' </summary>
    Public Overloads Function Acha1(Valor As Object, Usar_Ordem As Boolean, Inicio As Date?, Fim As Date?) As Boolean
        If Valor Is Nothing OrElse Not IsNumeric(Valor) Then Return False
        Dim Chave = CInt(Valor)
        Dim Achou As Boolean
        If Usar_Ordem Then
            Achou = Acha1(Function(M) M.Ordem = Chave, Nothing, True)
        Else
            If Not Inicio.HasValue OrElse Not Fim.HasValue Then Return False
            Dim De = Inicio.Value.Date
            Dim Ate = Fim.Value.Date
            Achou = Acha1(Function(M) M.Ordem_Filial = Chave AndAlso M.Periodo_Inicio = De AndAlso M.Periodo_Fim = Ate, Nothing, True)
        End If
        If Not Achou Then Return False
        Detalhe_Filial.Valor_Salvar = If(Linha.Ordem_Filial = 0, Nothing, CObj(Linha.Ordem_Filial))
        If _Carregar_Metas_Funcionarios Then Controlador_Meta_Funcionario.Pesquisar(Linha.Ordem)
        Atualizar_Estado()
        Return True
    End Function

    ''' <summary>
    ''' Writes the goal. Throws Campo_Obrigatorio_Branco without description, branch or period;
    ''' Campo_Incorreto when the period ends before it starts or meets the period of another goal
    ''' of the branch.
    ''' </summary>
    Public Overrides Sub Gravar_Linha()
        If String.IsNullOrWhiteSpace(Linha.Descricao) Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco("Descrição")
        If Linha.Ordem_Filial = 0 Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco("Filial")
        If Not Periodo_Inicio.HasValue Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco("Data Inicial")
        If Not Periodo_Fim.HasValue Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco("Data Final")
        If Linha.Periodo_Fim < Linha.Periodo_Inicio Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Incorreto("Data Errada", "O fim do período não pode ser anterior ao início.")

        Dim Filial = Linha.Ordem_Filial
        Dim Ordem_Atual = Linha.Ordem
        Dim Outras As List(Of Meta_Venda)
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Outras = Contexto.Set(Of Meta_Venda)().Where(Function(M) M.Ordem_Filial = Filial AndAlso M.Ordem <> Ordem_Atual).ToList()
        End Using
        Dim Conflito = Outras.FirstOrDefault(Function(M) Periodos_Cruzam(M.Periodo_Inicio, M.Periodo_Fim, Linha.Periodo_Inicio, Linha.Periodo_Fim))
        If Conflito IsNot Nothing Then
            Throw New S9_Excecao.Excecoes.Validacao.Campo_Incorreto("Data Inicial", "O período coincide com o da meta '" & Conflito.Descricao & "' desta filial.")
        End If

        MyBase.Gravar_Linha()
        Atualizar_Estado()
    End Sub

    ''' <summary>Whether the periods De1..Ate1 and De2..Ate2 share a day.</summary>
    Public Shared Function Periodos_Cruzam(De1 As Date, Ate1 As Date, De2 As Date, Ate2 As Date) As Boolean
        Return De1.Date <= Ate2.Date AndAlso De2.Date <= Ate1.Date
    End Function

    ''' <summary>Deletes the goal with its employee goals.</summary>
    Public Overrides Sub Apagar_Linha()
        Controlador_Meta_Funcionario.Pesquisar(Linha.Ordem)
        For Each Meta In Controlador_Meta_Funcionario.Lista.Cast(Of View_Meta_Funcionarios)().ToList()
            Controlador_Meta_Funcionario.Lista.Remove(Meta)
        Next
        Controlador_Meta_Funcionario.Gravar_Lista_Sync()
        MyBase.Apagar_Linha()
        Atualizar_Estado()
    End Sub
#End Region

#Region "Metas dos funcionários"
    ''' <summary>Deletes the employee goals given.</summary>
    Public Sub Remove_MetaFuncionarios(Metas As List(Of View_Meta_Funcionarios))
        For Each Meta In Metas
            Controlador_Meta_Funcionario.Lista.Remove(Meta)
        Next
        Controlador_Meta_Funcionario.Gravar_Lista_Sync()
    End Sub

    ''' <summary>Checks the change to apply to every employee goal (there must be some).</summary>
    Public Sub Validar_ValorMeta()
        Controlador_Editar.Validar()
        If Controlador_Meta_Funcionario.Lista.Count = 0 Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Incorreto("Reajuste", "Não há metas de funcionários para reajustar.")
    End Sub

    ''' <summary>Raises or lowers every employee goal by the change of Controlador_Editar and writes them.</summary>
    Public Sub Reajustar_ValorMeta()
        Validar_ValorMeta()
        For Each Meta In Controlador_Meta_Funcionario.Lista.Cast(Of View_Meta_Funcionarios)()
            Meta.Meta = Controlador_Editar.Reajustar(Meta.Meta)
        Next
        Controlador_Meta_Funcionario.Gravar_Lista_Sync()
    End Sub

    ''' <summary>
    ''' Copies into the saved goal the employee goals of Origem whose employees have none here yet,
    ''' and writes them.
    ''' </summary>
    Public Sub Copiar_Metas(Origem As Meta_Venda)
        If Linha Is Nothing OrElse Linha.Ordem = 0 Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Incorreto("Meta", "Grave a meta de vendas antes de copiar.")
        Dim Ordem_Origem = Origem.Ordem
        Dim Copiar As List(Of View_Meta_Funcionarios)
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Copiar = Contexto.Set(Of View_Meta_Funcionarios)().Where(Function(M) M.Ordem_Meta = Ordem_Origem).ToList()
        End Using
        Dim Existentes = Controlador_Meta_Funcionario.Lista.Cast(Of View_Meta_Funcionarios)().Select(Function(M) M.Ordem_Funcionario).ToList()
        For Each Meta In Copiar.Where(Function(M) Not Existentes.Contains(M.Ordem_Funcionario))
            Controlador_Meta_Funcionario.Lista.Add(New View_Meta_Funcionarios With {.Ordem_Meta = Linha.Ordem, .Ordem_Funcionario = Meta.Ordem_Funcionario, .Codigo = Meta.Codigo, .Apelido = Meta.Apelido, .Meta = Meta.Meta})
        Next
        Controlador_Meta_Funcionario.Gravar_Lista_Sync()
        Controlador_Meta_Funcionario.Envia_Propriedade_Alterada("Lista_Sync")
    End Sub
#End Region

End Class
