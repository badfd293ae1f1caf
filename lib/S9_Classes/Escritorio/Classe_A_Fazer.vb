Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' The to-do list (table A_Fazer): each employee sees the items he wrote and those whose permissions list him
''' (View_A_Fazer_Funcionarios); the search finds them by title in the area of the filter, open ones first by priority
''' and deadline.
''' </summary>
Public Class Classe_A_Fazer
    Inherits S9Classe_Dados(Of A_Fazer)
    Implements IClasse_Dados_Busca_Simples

    Private _Texto As String = ""
    Private _Controlador_Filtro As Classe_A_Fazer_Filtros
    Private _Carregamentos As Integer

    Public Sub New()
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
        AddHandler Detalhe_Areas.Valor_SalvarChanged, Sub()
                                                          If Linha IsNot Nothing Then Linha.Ordem_Area = CInt(Val(If(Detalhe_Areas.Valor_Salvar, 0)))
                                                      End Sub
    End Sub

    ''' <summary>The area of the item.</summary>
    Public ReadOnly Property Detalhe_Areas As New Detalhes_Sub_Tabela(Of A_Fazer_Areas, A_Fazer)(S9DbContext.Conexao, "Codigo", "Nome", "Ordem")

    ''' <summary>The search filter the user keeps (the area).</summary>
    Public ReadOnly Property Controlador_Filtro As Classe_A_Fazer_Filtros
        Get
            If _Controlador_Filtro Is Nothing Then _Controlador_Filtro = New Classe_A_Fazer_Filtros
            Return _Controlador_Filtro
        End Get
    End Property

    ''' <summary>The load asked last (Carregar's UserState).</summary>
    Public ReadOnly Property Ultimo_Alterador_De_Codigos As Object
        Get
            Return _Carregamentos
        End Get
    End Property

#Region "Pesquisa"

    Public Overloads Sub Pesquisar(Texto As String) Implements IClasse_Dados_Busca_Simples.Pesquisar
        _Texto = If(Texto, "").Trim()
        Pesquisar()
    End Sub

    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Dim Usuario = Ordem_Usuario_Atual()
        Dim Permitidos = Contexto_Pesquisa.Set(Of View_A_Fazer_Funcionarios)().Where(Function(P) P.Ordem_Funcionario = Usuario).Select(Function(P) P.Ordem_Pai)
        Dim Consulta = Contexto_Pesquisa.Set(Of A_Fazer)().Where(Function(A) A.Ordem_Funcionario = Usuario OrElse Permitidos.Contains(A.Ordem))
        If _Texto <> "" Then Consulta = Consulta.Where(Function(A) A.Titulo.Contains(_Texto))
        Dim Area = If(_Controlador_Filtro Is Nothing, 0, _Controlador_Filtro.Ordem_Area)
        If Area <> 0 Then Consulta = Consulta.Where(Function(A) A.Ordem_Area = Area)
        Return Consulta.OrderBy(Function(A) A.Concluido).ThenBy(Function(A) A.Prioridade).ThenBy(Function(A) A.Terminar_Ate).ThenBy(Function(A) A.Titulo)
    End Function

    ''' <summary>Reads the item Ordem into Linha before it returns (the screen reads Linha right after the call when a row was on screen); False when there is none.</summary>
    Public Function Carregar(Valor_Localizar As Object, Optional Procura_Codigo As Object = 0, Optional UserState As Object = Nothing) As Task(Of Boolean)
        _Carregamentos += 1
        Dim Ordem = CInt(Val(If(Valor_Localizar, 0)))
        Dim Achou = Acha1(Function(A) A.Ordem = Ordem, Nothing, True)
        If Achou Then Detalhe_Areas.Valor_Salvar = Linha.Ordem_Area
        Return Task.FromResult(Achou)
    End Function

#End Region

#Region "Gravação"

    ''' <summary>A new item keeps the priority 30 of the screen until it is changed.</summary>
    Public Overrides Sub Nova_Linha()
        MyBase.Nova_Linha()
        Linha.Prioridade = 30
        Detalhe_Areas.Valor_Salvar = Nothing
    End Sub

    ''' <summary>Saves the item; a new one is the user's, dated now. Title and area are required.</summary>
    Public Overrides Sub Gravar_Linha()
        If String.IsNullOrWhiteSpace(Linha.Titulo) Then Throw New Campo_Obrigatorio_Branco("Título")
        If Linha.Ordem_Area = 0 Then Throw New Campo_Obrigatorio_Branco("Área")
        If Linha.Ordem = 0 Then
            Linha.Ordem_Funcionario = Ordem_Usuario_Atual()
            Linha.Data_Cadastro = Date.Now
        End If
        MyBase.Gravar_Linha()
    End Sub

    ''' <summary>Deletes the item and its permissions.</summary>
    Public Overrides Sub Apagar_Linha()
        Dim Ordem = Linha.Ordem
        MyBase.Apagar_Linha()
        Dim Permissoes As New Classe_Escritorio_Seguranca(Of View_A_Fazer_Grupos, View_A_Fazer_Funcionarios) With {.Ordem_Pai = Ordem}
        Permissoes.Atualizar_Funcionarios()
        Permissoes.Atualiza_Grupos()
    End Sub

    ''' <summary>Marks the items (the rows chosen in the search) done, now, and searches again.</summary>
    Public Sub Concluir_A_Fazer(Itens As IList)
        Dim Ordens = Itens.Cast(Of A_Fazer_Pesquisa_Detalhe)().Select(Function(I) I.Ordem).ToList()
        If Ordens.Count = 0 Then Exit Sub
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID, False)
            For Each Item In Contexto.Set(Of A_Fazer)().Where(Function(A) Ordens.Contains(A.Ordem) AndAlso Not A.Concluido).ToList()
                Concluir(Item, Date.Now)
            Next
            Contexto.SaveChanges()
        End Using
        Executa_Pesquisa(Atualizar:=True)
    End Sub

    Public Shared Sub Concluir(Item As A_Fazer, Quando As Date)
        Item.Concluido = True
        Item.Data_Conclusao = Quando
    End Sub

#End Region

    ''' <summary>Prints the to-do items given (the register prints the item shown, read by the to-do report's search).</summary>
    Public Sub Abrir_Relatorio_A_Fazer(Itens As IList)
        Dim Layout As New Modelo_Relatorio("A Fazer")
        Layout.Coluna("Titulo", "Título").Coluna("Descricao", "Descrição").Coluna("Prioridade", "Prioridade", "N0").
            Coluna("Terminar_Ate", "Terminar até", "dd/MM/yyyy").Coluna("Concluido", "Concluído")
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        Relatorio.Abrir(Itens, Layout)
    End Sub

#Region "Contagens"

    ''' <summary>How many items the user wrote.</summary>
    Public Function Contar_Registros() As Integer
        Return Do_Usuario().Count()
    End Function

    Public Function Contar_Total_Concluidos() As Integer
        Return Do_Usuario().Count(Function(A) A.Concluido)
    End Function

    Public Function Contar_Total_Nao_Concluidos() As Integer
        Return Do_Usuario().Count(Function(A) Not A.Concluido)
    End Function

    ''' <summary>How many open items of the user end today.</summary>
    Public Function Contar_Registros_Vencem_Hoje() As Integer
        Dim Hoje = Date.Today, Amanha = Date.Today.AddDays(1)
        Return Do_Usuario().Count(Function(A) Not A.Concluido AndAlso A.Terminar_Ate >= Hoje AndAlso A.Terminar_Ate < Amanha)
    End Function

    Private Function Do_Usuario() As IQueryable(Of A_Fazer)
        Dim Usuario = Ordem_Usuario_Atual()
        Return Contexto_Linha.Set(Of A_Fazer)().Where(Function(A) A.Ordem_Funcionario = Usuario)
    End Function

#End Region

End Class
