Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.Data.Entity
Imports System.Data.Entity.Core.Objects
Imports System.Data.Entity.Infrastructure
Imports System.Linq.Expressions
Imports System.Reflection
Imports JaltaRio_Classe_Dados.Excecoes

''' <summary>
''' Data class of one table: the current row (Linha) with its own context, the result list of the
''' searches (Lista) with another context, paging, and the writing of both. The controllers of the
''' screens derive from it.
''' </summary>
Public Class JaltaRioClasse_Dados(Of Entidade As {Class, New}, Contexto As DbContext)
    Inherits BindableBase
    Implements IDisposable

    Private _Conexao As String
    Private ReadOnly _Caminho_ArqID As String
    Private ReadOnly _Contexto_Externo As Boolean
    Private _Contexto_Linha As Contexto
    Private _Contexto_Lista As Contexto
    Private _Linha As Entidade
    Private _Linha_Nova As Boolean
    Private _Situacao_Linha As Situacao_Linha = Situacao_Linha.Sem_Linha
    Private _Lista As IList
    Private _Lista_Editavel As Boolean
    Private _Qtde_Por_Pagina As Integer
    Private _Pagina_Atual As Integer
    Private _Ultima_Pagina As Boolean = True
    Private _Ultima_Consulta As IQueryable
    Private _Ultima_Sem_Rastreamento As Boolean

    Public Event Pesquisa_Concluida As Pesquisa_ConcluidaEventHandler
    Public Event Gravar_Lista_Concluido()

#Region "Iniciadores"
    ''' <summary>
    ''' The contexts are opened on first use with this connection.
    ''' </summary>
    Public Sub New(Conexao As String, Caminho_ArqID As String)
        _Conexao = Conexao
        _Caminho_ArqID = Caminho_ArqID
    End Sub

    ''' <summary>
    ''' Works on a context opened by the caller, for the row and for the list; the caller
    ''' disposes it.
    ''' </summary>
    Public Sub New(DbEntity As Contexto)
        _Contexto_Linha = DbEntity
        _Contexto_Lista = DbEntity
        _Contexto_Externo = True
        _Conexao = DbEntity.Database.Connection.ConnectionString
    End Sub

    ''' <summary>
    ''' Opens a context on Conexao. A data class whose context type needs more than the
    ''' connection string overrides it.
    ''' </summary>
    Protected Overridable Function Criar_Contexto() As Contexto
        Return DirectCast(Activator.CreateInstance(GetType(Contexto), _Conexao), Contexto)
    End Function
#End Region

#Region "Propriedades"
    Public ReadOnly Property Conexao As String
        Get
            Return _Conexao
        End Get
    End Property

    ''' <summary>
    ''' Works on another database from now on (the offline one when the main one cannot be reached):
    ''' the contexts opened are dropped and the next ones open on Conexao.
    ''' </summary>
    Public Sub Trocar_Conexao(Conexao As String)
        If _Contexto_Externo OrElse Conexao = _Conexao Then Exit Sub
        Descartar_Contexto_Linha()
        If _Contexto_Lista IsNot Nothing Then _Contexto_Lista.Dispose()
        _Contexto_Lista = Nothing
        _Conexao = Conexao
    End Sub

    Public ReadOnly Property Caminho_ArqID As String
        Get
            Return _Caminho_ArqID
        End Get
    End Property

    ''' <summary>Context of the current row: Nova_Linha, Acha1, Gravar_Linha, Apagar_Linha.</summary>
    Public Property Contexto_Linha As Contexto
        Get
            If _Contexto_Linha Is Nothing Then _Contexto_Linha = Criar_Contexto()
            Return _Contexto_Linha
        End Get
        Set(value As Contexto)
            _Contexto_Linha = value
        End Set
    End Property

    ''' <summary>Context of the list: searches and Gravar_Lista.</summary>
    Public Property Contexto_Lista As Contexto
        Get
            If _Contexto_Lista Is Nothing Then _Contexto_Lista = Criar_Contexto()
            Return _Contexto_Lista
        End Get
        Set(value As Contexto)
            _Contexto_Lista = value
        End Set
    End Property

    Public Overridable Property Linha As Entidade
        Get
            Return _Linha
        End Get
        Set(value As Entidade)
            _Linha = value
            Envia_Propriedade_Alterada("Linha")
        End Set
    End Property

    ''' <summary>True while the current row came from Nova_Linha and was not written yet.</summary>
    Public Property Linha_Nova As Boolean
        Get
            Return _Linha_Nova
        End Get
        Set(value As Boolean)
            SetProperty(_Linha_Nova, value)
        End Set
    End Property

    Public Property Situacao_Linha As Situacao_Linha
        Get
            Return _Situacao_Linha
        End Get
        Set(value As Situacao_Linha)
            SetProperty(_Situacao_Linha, value)
        End Set
    End Property

    ''' <summary>Result of the last search, or the list started by Inicia_Lista_*.</summary>
    Public Overridable ReadOnly Property Lista As IList
        Get
            Return _Lista
        End Get
    End Property

    Public ReadOnly Property Lista_Tem_Registros As Boolean
        Get
            Return Lista IsNot Nothing AndAlso Lista.Count > 0
        End Get
    End Property

    ''' <summary>Rows read per page; 0 reads all rows at once.</summary>
    Public Property Qtde_Por_Pagina As Integer
        Get
            Return _Qtde_Por_Pagina
        End Get
        Set(value As Integer)
            SetProperty(_Qtde_Por_Pagina, value)
        End Set
    End Property

    Public ReadOnly Property Pagina_Atual As Integer
        Get
            Return _Pagina_Atual
        End Get
    End Property

    ''' <summary>True when the last page read is the last one of the search.</summary>
    Public ReadOnly Property Ultima_Pagina As Boolean
        Get
            Return _Ultima_Pagina
        End Get
    End Property

    ''' <summary>
    ''' When set before a search, Pesquisa_Concluida carries them so that the handler can call
    ''' Nome_do_Metodo on Sender with these arguments.
    ''' </summary>
    Public Property Pesquisa_Continuacao_Sender As Object
    Public Property Pesquisa_Continuacao_Metodo As String
    Public Property Pesquisa_Continuacao_Argumentos As Object()
#End Region

#Region "Linha"
    ''' <summary>
    ''' Starts a new row in a fresh row context; Gravar_Linha inserts it.
    ''' </summary>
    Public Overridable Sub Nova_Linha()
        Descartar_Contexto_Linha()
        Dim Nova As New Entidade
        Contexto_Linha.Set(Of Entidade)().Add(Nova)
        Linha_Nova = True
        Linha = Nova
        Situacao_Linha = Situacao_Linha.Cadastrada_Incluida
    End Sub

    ''' <summary>
    ''' Reads the first row that meets the condition into Linha, as stored. Incluir names the related rows
    ''' read with it; Novo_Contexto reads it in a fresh context, dropping unsaved changes.
    ''' Returns False, with no current row, when none is found; a new row not yet written that meets the
    ''' condition by what was typed into it (a code that finds nothing) then stays current, in its context, to be
    ''' written under it (for a register's code box, Acha1_Codigo, a stored row that meets it only by what was typed over
    ''' it also gives what was typed to a new row instead, and is left as stored).
    ''' </summary>
    Public Overridable Function Acha1(Condicao As Expression(Of Func(Of Entidade, Boolean)), Optional Incluir As String() = Nothing, Optional Novo_Contexto As Boolean = False) As Boolean
        Dim Situacao_Anterior = Situacao_Linha
        Situacao_Linha = Situacao_Linha.Buscando_Linha
        Dim Nova As Entidade = If(_Linha_Nova, _Linha, Nothing)
        Dim Contexto_Nova As Contexto = If(Nova IsNot Nothing AndAlso Not _Contexto_Externo, _Contexto_Linha, Nothing)
        ' A stored row: the row as stored and what was typed over it, read before its context is dropped (its changes not
        ' detected, as the search does not detect them).
        Dim Guardada As Entidade = Nothing, Digitados As New Dictionary(Of String, Object), Entrada As ObjectStateEntry = Nothing
        If _Codigo_Digitado AndAlso Nova Is Nothing AndAlso _Linha IsNot Nothing AndAlso _Contexto_Linha IsNot Nothing AndAlso DirectCast(_Contexto_Linha, IObjectContextAdapter).ObjectContext.ObjectStateManager.TryGetObjectStateEntry(_Linha, Entrada) AndAlso Entrada.State <> EntityState.Added Then
            Guardada = New Entidade
            For Campo = 0 To Entrada.OriginalValues.FieldCount - 1
                Dim Propriedade = GetType(Entidade).GetProperty(Entrada.OriginalValues.GetName(Campo))
                Dim Antes = If(Entrada.OriginalValues.IsDBNull(Campo), Nothing, Entrada.OriginalValues(Campo))
                Propriedade.SetValue(Guardada, Antes)
                If Not Equals(Antes, Propriedade.GetValue(_Linha)) Then Digitados(Propriedade.Name) = Propriedade.GetValue(_Linha)
            Next
        End If
        Try
            If Contexto_Nova IsNot Nothing Then
                ' The new row keeps its context until the search is known.
                _Contexto_Linha = Nothing
            ElseIf Novo_Contexto OrElse _Linha_Nova Then
                Descartar_Contexto_Linha()
            End If

            Dim Consulta As IQueryable(Of Entidade) = Contexto_Linha.Set(Of Entidade)()
            If Incluir IsNot Nothing Then
                For Each Caminho In Incluir
                    Consulta = Consulta.Include(Caminho)
                Next
            End If

            Dim Guardadas = Linhas_Guardadas(_Contexto_Linha)
            Dim Encontrada = Consulta.Where(DirectCast(New Valores_Por_Object().Visit(Condicao), Expression(Of Func(Of Entidade, Boolean)))).FirstOrDefault()
            ' A row the context already kept unchanged (written since by another screen) is read again, as stored.
            If Encontrada IsNot Nothing AndAlso Guardadas.Contains(Encontrada) Then DirectCast(Contexto_Linha, IObjectContextAdapter).ObjectContext.Refresh(RefreshMode.StoreWins, Encontrada)
            If Encontrada Is Nothing AndAlso Nova IsNot Nothing AndAlso Atende(Condicao, Nova) Then
                Voltar_Contexto_Nova(Contexto_Nova)
                Situacao_Linha = Situacao_Anterior
                Return False
            End If
            If Encontrada Is Nothing AndAlso Guardada IsNot Nothing AndAlso Atende(Condicao, _Linha, Guardada) Then
                Dim Anterior = _Linha
                Nova_Linha()
                For Each Digitado In Digitados
                    Dim Propriedade = GetType(Entidade).GetProperty(Digitado.Key)
                    Propriedade.SetValue(Linha, Digitado.Value)
                    Propriedade.SetValue(Anterior, Propriedade.GetValue(Guardada))
                Next
                Return False
            End If
            If Contexto_Nova IsNot Nothing AndAlso Contexto_Nova IsNot _Contexto_Lista Then Contexto_Nova.Dispose()
            Linha_Nova = False
            Linha = Encontrada
            Situacao_Linha = If(Encontrada Is Nothing, Situacao_Linha.Sem_Linha, Situacao_Linha.Consultada)
            Return Encontrada IsNot Nothing
        Catch
            Voltar_Contexto_Nova(Contexto_Nova)
            Situacao_Linha = Situacao_Anterior
            Throw
        End Try
    End Function

    Private _Codigo_Digitado As Boolean

    ''' <summary>
    ''' Acha1 for a register's code box: a code no row has, typed over a stored row, becomes a new row under that code, and
    ''' the stored row is left as stored.
    ''' </summary>
    Protected Function Acha1_Codigo(Condicao As Expression(Of Func(Of Entidade, Boolean)), Incluir As String(), Novo_Contexto As Boolean) As Boolean
        _Codigo_Digitado = True
        Try
            Return Acha1(Condicao, Incluir, Novo_Contexto)
        Finally
            _Codigo_Digitado = False
        End Try
    End Function

    ''' <summary>True when the row meets the condition by what was typed into it (a blank row, or the row as stored, does not meet it).</summary>
    Private Shared Function Atende(Condicao As Expression(Of Func(Of Entidade, Boolean)), Linha As Entidade, Optional Antes As Entidade = Nothing) As Boolean
        Try
            Dim Teste = Condicao.Compile()
            Return Teste(Linha) AndAlso Not Teste(If(Antes, New Entidade))
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' A condition's value that reads no row and goes through an Object (CLng(Valor) of a key handed on as Object, a
    ''' field of the item a list holds as Object) is reckoned before the query, as Entity Framework takes no Object.
    ''' </summary>
    Private Class Valores_Por_Object
        Inherits ExpressionVisitor
        Public Overrides Function Visit(node As Expression) As Expression
            If node Is Nothing Then Return Nothing
            Dim Tipo = If(Nullable.GetUnderlyingType(node.Type), node.Type)
            If Not (Tipo.IsPrimitive OrElse Tipo.IsEnum OrElse {GetType(String), GetType(Decimal), GetType(Date), GetType(Guid)}.Contains(Tipo)) Then Return MyBase.Visit(node)
            Dim Partes As New Partes_Expressao
            Partes.Visit(node)
            If Partes.Lista.OfType(Of ParameterExpression)().Any() OrElse Not Partes.Lista.Any(Function(P) P.Type Is GetType(Object)) Then Return MyBase.Visit(node)
            ' Held in a field, as a captured variable is, so that Entity Framework sends it as a parameter.
            Dim Valor = Activator.CreateInstance(GetType(Runtime.CompilerServices.StrongBox(Of )).MakeGenericType(node.Type), Expression.Lambda(node).Compile().DynamicInvoke())
            Return Expression.Field(Expression.Constant(Valor), "Value")
        End Function
    End Class

    Private Class Partes_Expressao
        Inherits ExpressionVisitor
        Public ReadOnly Lista As New List(Of Expression)
        Public Overrides Function Visit(node As Expression) As Expression
            If node IsNot Nothing Then Lista.Add(node)
            Return MyBase.Visit(node)
        End Function
    End Class

    ''' <summary>The new row's context, kept aside by Acha1, becomes the row context again.</summary>
    Private Sub Voltar_Contexto_Nova(Contexto_Nova As Contexto)
        If Contexto_Nova Is Nothing OrElse _Contexto_Linha Is Contexto_Nova Then Exit Sub
        Descartar_Contexto_Linha()
        _Contexto_Linha = Contexto_Nova
    End Sub

    ''' <summary>
    ''' Reads the row whose key (Busca_PK) is Ordem.
    ''' </summary>
    Public Overridable Function Acha1(Ordem As Long, Optional Incluir As String() = Nothing, Optional Novo_Contexto As Boolean = False) As Boolean
        Return Acha1(Condicao_Chave(Ordem), Incluir, Novo_Contexto)
    End Function

    ''' <summary>
    ''' Writes the current row (insert when new, update otherwise).
    ''' </summary>
    Public Overridable Sub Gravar_Linha()
        If Linha Is Nothing Then Throw New InvalidOperationException("Não há registro para gravar.")

        Dim Entrada = Contexto_Linha.Entry(Linha)
        If Entrada.State = EntityState.Detached Then
            If _Linha_Nova Then
                Contexto_Linha.Set(Of Entidade)().Add(Linha)
            Else
                Contexto_Linha.Set(Of Entidade)().Attach(Linha)
                Entrada.State = EntityState.Modified
            End If
        End If

        Salvar(Contexto_Linha, False)

        Linha_Nova = False
        Situacao_Linha = Situacao_Linha.Alterada
        Envia_Propriedade_Alterada("Linha")
    End Sub

    ''' <summary>
    ''' Deletes the current row from the database. When the database refuses, the row stays
    ''' current and unchanged and the error is thrown (Falha_Exclusao when other rows refer to it).
    ''' </summary>
    Public Overridable Sub Apagar_Linha()
        If Linha Is Nothing Then Throw New InvalidOperationException("Não há registro para apagar.")

        Dim Situacao_Anterior = Situacao_Linha
        Situacao_Linha = Situacao_Linha.Excluindo

        Dim Entrada = Contexto_Linha.Entry(Linha)
        If _Linha_Nova Then
            ' Never written: dropping it from the context is enough.
            Entrada.State = EntityState.Detached
        Else
            If Entrada.State = EntityState.Detached Then Contexto_Linha.Set(Of Entidade)().Attach(Linha)
            Contexto_Linha.Set(Of Entidade)().Remove(Linha)
            Try
                Salvar(Contexto_Linha, True)
            Catch
                Entrada.State = EntityState.Unchanged
                Situacao_Linha = Situacao_Anterior
                Throw
            End Try
        End If

        If Lista IsNot Nothing AndAlso Lista.Contains(Linha) AndAlso Not Lista.IsFixedSize AndAlso Not Lista.IsReadOnly Then
            Lista.Remove(Linha)
        End If

        Linha_Nova = False
        Linha = Nothing
        Situacao_Linha = Situacao_Linha.Sem_Linha
    End Sub

    ''' <summary>
    ''' Drops the unsaved changes of the row and of the list: changed rows get their database
    ''' values back, added rows leave the context, deleted rows come back.
    ''' </summary>
    Public Overridable Sub Cancela_Alteracoes()
        For Each Ctx In {_Contexto_Linha, _Contexto_Lista}.Where(Function(C) C IsNot Nothing).Distinct()
            For Each Entrada In Ctx.ChangeTracker.Entries().ToList()
                Select Case Entrada.State
                    Case EntityState.Added
                        Entrada.State = EntityState.Detached
                    Case EntityState.Modified
                        Entrada.CurrentValues.SetValues(Entrada.OriginalValues)
                        Entrada.State = EntityState.Unchanged
                    Case EntityState.Deleted
                        Entrada.State = EntityState.Unchanged
                End Select
            Next
        Next

        If _Linha_Nova Then
            Linha_Nova = False
            Linha = Nothing
            Situacao_Linha = Situacao_Linha.Sem_Linha
        Else
            Envia_Propriedade_Alterada("Linha")
        End If
        Envia_Propriedade_Alterada("Lista")
    End Sub

    ''' <summary>
    ''' The key property of the entity, as the model of the context maps it.
    ''' </summary>
    Public Function Busca_PK() As PropertyInfo
        Dim Contexto_Objetos = DirectCast(Contexto_Linha, IObjectContextAdapter).ObjectContext
        Dim Conjunto = Contexto_Objetos.CreateObjectSet(Of Entidade)().EntitySet
        Dim Chave = Conjunto.ElementType.KeyMembers.FirstOrDefault()
        If Chave Is Nothing Then Return Nothing
        Return GetType(Entidade).GetProperty(Chave.Name)
    End Function

    Private Function Condicao_Chave(Valor As Object) As Expression(Of Func(Of Entidade, Boolean))
        Dim Chave = Busca_PK()
        If Chave Is Nothing Then Throw New InvalidOperationException("Nenhuma PK localizada em " & GetType(Entidade).Name)

        Dim Tipo_Chave = If(Nullable.GetUnderlyingType(Chave.PropertyType), Chave.PropertyType)
        Dim Parametro = Expression.Parameter(GetType(Entidade), "E")
        ' The key held in a field, as a captured variable is, so that Entity Framework sends it as a parameter.
        Dim Caixa = Activator.CreateInstance(GetType(Runtime.CompilerServices.StrongBox(Of )).MakeGenericType(Tipo_Chave), Convert.ChangeType(Valor, Tipo_Chave))
        Dim Comparacao = Expression.Equal(Expression.Property(Parametro, Chave),
                                          Expression.Convert(Expression.Field(Expression.Constant(Caixa), "Value"), Chave.PropertyType))
        Return Expression.Lambda(Of Func(Of Entidade, Boolean))(Comparacao, Parametro)
    End Function

    Private Sub Descartar_Contexto_Linha()
        If _Contexto_Externo OrElse _Contexto_Linha Is Nothing Then Exit Sub
        If _Contexto_Linha IsNot _Contexto_Lista Then _Contexto_Linha.Dispose()
        _Contexto_Linha = Nothing
    End Sub
#End Region

#Region "Lista"
    ''' <summary>
    ''' Builds the search of the data class on the given context. The controllers override it
    ''' with their filters; this one reads every row of the table in key order.
    ''' </summary>
    Public Overridable Function Monta_Query_Pro(Contexto_Pesquisa As Contexto) As IQueryable
        Dim Chave = Busca_PK()
        Dim Consulta As IQueryable(Of Entidade) = Contexto_Pesquisa.Set(Of Entidade)()
        If Chave Is Nothing Then Return Consulta

        Dim Parametro = Expression.Parameter(GetType(Entidade), "E")
        Dim Seletor = Expression.Lambda(Expression.Property(Parametro, Chave), Parametro)
        Dim Ordenacao = Expression.Call(GetType(Queryable), "OrderBy", {GetType(Entidade), Chave.PropertyType}, Consulta.Expression, Expression.Quote(Seletor))
        Return Consulta.Provider.CreateQuery(Of Entidade)(Ordenacao)
    End Function

    ''' <summary>
    ''' Runs the search of the data class (Monta_Query_Pro) from its first page.
    ''' </summary>
    Public Overridable Sub Pesquisar()
        Executa_Pesquisa(Monta_Query_Pro(Contexto_Lista), 1)
    End Sub

    ''' <summary>
    ''' Reads one page of the search into Lista, its rows as stored, and raises Pesquisa_Concluida.
    ''' Consulta: the search; Nothing repeats the last one. Pagina: 1 and up; 0 repeats the
    ''' current page. Atualizar: a repeated search is built again in a fresh list context, so
    ''' rows changed elsewhere show their stored values. Sem_Rastreamento: the rows are read only (not written by
    ''' Gravar_Lista). Acrescentar: the page is added to the rows already in Lista.
    ''' Selecionar_Primeira: the first row read becomes Linha. Sem_Evento: Pesquisa_Concluida is
    ''' not raised.
    ''' An error is passed in the event; unless a handler sets Handled it is thrown.
    ''' </summary>
    Public Overridable Sub Executa_Pesquisa(Optional Consulta As IQueryable = Nothing,
                                            Optional Pagina As Integer = 0,
                                            Optional Atualizar As Boolean = False,
                                            Optional Sem_Rastreamento As Boolean = False,
                                            Optional Acrescentar As Boolean = False,
                                            Optional Selecionar_Primeira As Boolean = False,
                                            Optional Sem_Evento As Boolean = False)
        Dim Erro As Exception = Nothing
        Dim Lidos As Integer = 0

        Try
            ' A search given by the caller is bound to its context, so only a repeated one is
            ' read again in a fresh context.
            If Atualizar AndAlso Consulta Is Nothing AndAlso Not _Contexto_Externo AndAlso _Contexto_Lista IsNot Nothing Then
                If _Contexto_Lista IsNot _Contexto_Linha Then _Contexto_Lista.Dispose()
                _Contexto_Lista = Nothing
                _Ultima_Consulta = Nothing
            End If

            If Consulta Is Nothing Then
                Consulta = If(_Ultima_Consulta, Monta_Query_Pro(Contexto_Lista))
                Sem_Rastreamento = Sem_Rastreamento OrElse _Ultima_Sem_Rastreamento
            End If
            _Ultima_Consulta = Consulta
            _Ultima_Sem_Rastreamento = Sem_Rastreamento

            If Pagina <= 0 Then Pagina = Math.Max(_Pagina_Atual, 1)

            Dim Leitura As IQueryable = If(Sem_Rastreamento, QueryableExtensions.AsNoTracking(Consulta), Consulta)
            If _Qtde_Por_Pagina > 0 Then
                ' One row more than the page tells whether another page follows.
                Leitura = Paginar(Leitura, (Pagina - 1) * _Qtde_Por_Pagina, _Qtde_Por_Pagina + 1)
            End If

            ' A row edited in the list and not yet written is changed, and keeps its edits.
            If Not Sem_Rastreamento Then _Contexto_Lista?.ChangeTracker.DetectChanges()
            Dim Guardadas = If(Sem_Rastreamento, New HashSet(Of Object), Linhas_Guardadas(_Contexto_Lista))
            Dim Linhas As New List(Of Object)
            For Each Item In Leitura
                Linhas.Add(Item)
            Next
            Ler_Gravadas(Linhas, Guardadas)

            Dim Ultima = _Qtde_Por_Pagina <= 0 OrElse Linhas.Count <= _Qtde_Por_Pagina
            If Not Ultima Then Linhas.RemoveAt(Linhas.Count - 1)
            Lidos = Linhas.Count

            ' A new list each time: the bound views never see a list change under them, whatever
            ' thread the search runs on.
            Dim Nova_Lista = Criar_Lista(Consulta.ElementType)
            If Acrescentar AndAlso _Lista IsNot Nothing AndAlso _Lista.GetType Is Nova_Lista.GetType Then
                For Each Item In _Lista
                    Nova_Lista.Add(Item)
                Next
            End If
            For Each Item In Linhas
                Nova_Lista.Add(Item)
            Next

            _Lista_Editavel = False
            _Pagina_Atual = Pagina
            _Ultima_Pagina = Ultima
            Atribuir_Lista(Nova_Lista)
            Envia_Propriedade_Alterada("Pagina_Atual")
            Envia_Propriedade_Alterada("Ultima_Pagina")
            Envia_Propriedade_Alterada("Lista_Tem_Registros")

            If Selecionar_Primeira AndAlso Linhas.Count > 0 AndAlso TypeOf Linhas(0) Is Entidade Then
                Linha_Nova = False
                Linha = DirectCast(Linhas(0), Entidade)
                Situacao_Linha = Situacao_Linha.Consultada
            End If
        Catch ex As Exception
            Erro = ex
        End Try

        If Sem_Evento Then
            If Erro IsNot Nothing Then Throw Erro
            Exit Sub
        End If

        Dim Args As New Pesquisa_ConcluidaEventArgs(Lidos, _Lista, Erro) With {
            .Sender = Pesquisa_Continuacao_Sender,
            .Nome_do_Metodo = Pesquisa_Continuacao_Metodo,
            .Argumentos_do_Metodo = Pesquisa_Continuacao_Argumentos}
        RaiseEvent Pesquisa_Concluida(Me, Args)

        If Erro IsNot Nothing AndAlso Not Args.Handled Then Throw Erro
    End Sub

    Public Overridable Sub Proxima_Pagina(Optional Acrescentar As Boolean = False)
        If _Ultima_Pagina Then Exit Sub
        Executa_Pesquisa(Nothing, _Pagina_Atual + 1, False, False, Acrescentar)
    End Sub

    Public Overridable Sub Pagina_Anterior()
        If _Pagina_Atual <= 1 Then Exit Sub
        Executa_Pesquisa(Nothing, _Pagina_Atual - 1)
    End Sub

    ''' <summary>
    ''' Starts an empty list whose rows are written by Gravar_Lista: a row added to the list is
    ''' inserted, a row removed from it is deleted. Tipo is the row type (the entity by default).
    ''' </summary>
    Public Overridable Sub Inicia_Lista_Editavel(Optional Tipo As Type = Nothing)
        Dim Nova_Lista = Criar_Lista(If(Tipo, GetType(Entidade)))
        AddHandler DirectCast(Nova_Lista, INotifyCollectionChanged).CollectionChanged, AddressOf Lista_Editavel_Alterada
        _Lista_Editavel = True
        _Pagina_Atual = 0
        _Ultima_Pagina = True
        Atribuir_Lista(Nova_Lista)
    End Sub

    ''' <summary>
    ''' Starts a list of rows of type T that are only shown, never written. Itens fills it;
    ''' Acrescentar keeps the rows already in a list of that type; Sem_Notificacao does not tell
    ''' the bound views (the caller does it).
    ''' </summary>
    Public Overridable Sub Inicia_Lista_Nao_Editavel(Of T)(Optional Itens As IEnumerable(Of T) = Nothing, Optional Acrescentar As Boolean = False, Optional Sem_Notificacao As Boolean = False)
        Dim Nova_Lista As ObservableCollection(Of T)
        If Acrescentar AndAlso TypeOf _Lista Is ObservableCollection(Of T) Then
            Nova_Lista = New ObservableCollection(Of T)(DirectCast(_Lista, ObservableCollection(Of T)))
        Else
            Nova_Lista = New ObservableCollection(Of T)
        End If
        If Itens IsNot Nothing Then
            For Each Item In Itens
                Nova_Lista.Add(Item)
            Next
        End If

        _Lista_Editavel = False
        _Lista = Nova_Lista
        If Not Sem_Notificacao Then
            Envia_Propriedade_Alterada("Lista")
            Envia_Propriedade_Alterada("Lista_Tem_Registros")
        End If
    End Sub

    ''' <summary>
    ''' Writes the changes of the list rows and raises Gravar_Lista_Concluido.
    ''' </summary>
    Public Overridable Sub Gravar_Lista()
        Salvar(Contexto_Lista, False)
        RaiseEvent Gravar_Lista_Concluido()
    End Sub

    Protected Sub Atribuir_Lista(Nova_Lista As IList)
        _Lista = Nova_Lista
        Envia_Propriedade_Alterada("Lista")
    End Sub

    Private Sub Lista_Editavel_Alterada(sender As Object, e As NotifyCollectionChangedEventArgs)
        If Not _Lista_Editavel OrElse sender IsNot _Lista Then Exit Sub

        If e.OldItems IsNot Nothing Then
            For Each Item In e.OldItems
                Dim Entrada = Contexto_Lista.Entry(Item)
                If Entrada.State = EntityState.Added Then
                    Entrada.State = EntityState.Detached
                ElseIf Entrada.State <> EntityState.Detached Then
                    Entrada.State = EntityState.Deleted
                End If
            Next
        End If
        If e.NewItems IsNot Nothing Then
            For Each Item In e.NewItems
                If Contexto_Lista.Entry(Item).State = EntityState.Detached Then Contexto_Lista.Set(Item.GetType).Add(Item)
            Next
        End If
        Envia_Propriedade_Alterada("Lista_Tem_Registros")
    End Sub

    Private Shared Function Criar_Lista(Tipo As Type) As IList
        Return DirectCast(Activator.CreateInstance(GetType(ObservableCollection(Of )).MakeGenericType(Tipo)), IList)
    End Function

    ''' <summary>The rows the context (the list's or the row's) keeps unchanged (none before its first read).</summary>
    Private Shared Function Linhas_Guardadas(Contexto_Lido As DbContext) As HashSet(Of Object)
        If Contexto_Lido Is Nothing Then Return New HashSet(Of Object)
        Return New HashSet(Of Object)(DirectCast(Contexto_Lido, IObjectContextAdapter).ObjectContext.ObjectStateManager.
            GetObjectStateEntries(EntityState.Unchanged).Where(Function(E) Not E.IsRelationship).Select(Function(E) E.Entity))
    End Function

    ''' <summary>
    ''' A search shows its rows as stored: a row read that the list's context already kept unchanged (read by an earlier
    ''' search, written since through the row's context or by another controller) is read again from the database, where
    ''' Entity Framework gives back the copy it keeps; a row changed in the list and not yet written keeps its changes.
    ''' </summary>
    Private Sub Ler_Gravadas(Linhas As List(Of Object), Guardadas As HashSet(Of Object))
        Dim Antigas = Linhas.Where(Function(L) Guardadas.Contains(L)).ToList()
        If Antigas.Count > 0 Then DirectCast(_Contexto_Lista, IObjectContextAdapter).ObjectContext.Refresh(RefreshMode.StoreWins, Antigas)
    End Sub

    Private Shared Function Paginar(Consulta As IQueryable, Pular As Integer, Ler As Integer) As IQueryable
        Dim Tipo = Consulta.ElementType
        Dim Expressao = Expression.Call(GetType(Queryable), "Take", {Tipo},
                                        Expression.Call(GetType(Queryable), "Skip", {Tipo}, Consulta.Expression, Expression.Constant(Pular)),
                                        Expression.Constant(Ler))
        Return Consulta.Provider.CreateQuery(Expressao)
    End Function
#End Region

#Region "Gravação"
    ''' <summary>
    ''' Saves the context, translating the refusals of the database: a duplicated key into
    ''' Chave_Duplicada, a row still referred to (when deleting) into Falha_Exclusao, any other
    ''' failure to write into Falha_Insercao.
    ''' </summary>
    Protected Sub Salvar(Contexto_Gravar As Contexto, Exclusao As Boolean)
        Try
            Contexto_Gravar.SaveChanges()
        Catch ex As DbUpdateException
            Throw JaltaRioClasse_Dados.Traduz_Falha(ex, Exclusao)
        End Try
    End Sub

#End Region

#Region "IDisposable"
    Public Sub Dispose() Implements IDisposable.Dispose
        If Not _Contexto_Externo Then
            If _Contexto_Linha IsNot Nothing Then _Contexto_Linha.Dispose()
            If _Contexto_Lista IsNot Nothing AndAlso _Contexto_Lista IsNot _Contexto_Linha Then _Contexto_Lista.Dispose()
        End If
        _Contexto_Linha = Nothing
        _Contexto_Lista = Nothing
    End Sub
#End Region

End Class
