Imports System.Data.Common
Imports System.Data.Entity.Infrastructure
Imports System.Data.Entity.Infrastructure.Interception
Imports System.Runtime.Serialization
Imports System.Text.RegularExpressions
Imports S9_Classe_Dados

''' <summary>
''' Runs the program's own data access with no server: while it is in use, a connection to the server "sem_servidor"
''' (Conexao) is taken as open and its database as existing; every query Entity Framework sends on it is kept in
''' Comandos, as SQL Server would get it (its values in Valores: an insert's by column, with the new key as Ordem), and
''' answered with no rows (a query of one table given rows in Linhas, with all of them, whatever it filters; a join of a
''' table given rows under its name and " JOIN", rows named as the join's columns, the same); a save's
''' row inserted gets a new key, the others are taken as written; a row deleted (by its Ordem) is no longer answered.
''' </summary>
Public Class Sem_Servidor
    Implements IDbConnectionInterceptor, IDbCommandInterceptor, IDbTransactionInterceptor, IDisposable

    Public Const Conexao As String = "Data Source=sem_servidor;Initial Catalog=teste"

    ''' <summary>The schema the model creates (the CREATE script of a context over Conexao, never opened), made once.</summary>
    Public Shared ReadOnly Property Esquema As String
        Get
            Return _Esquema.Value
        End Get
    End Property

    Private Shared ReadOnly _Esquema As New Lazy(Of String)(
        Function()
            Versao_Fixa.Registrar()
            Using Contexto As New S9DbContext(Conexao)
                Return DirectCast(Contexto, IObjectContextAdapter).ObjectContext.CreateDatabaseScript()
            End Using
        End Function)

    Public ReadOnly Property Comandos As New List(Of String)
    Public ReadOnly Property Valores As New List(Of Dictionary(Of String, Object))
    ''' <summary>The values of the first insert into Tabela / update of Tabela sent.</summary>
    Public Function Inserida(Tabela As String) As Dictionary(Of String, Object)
        Return Valores(Comandos.FindIndex(Function(C) C.StartsWith("INSERT [dbo].[" & Tabela & "](")))
    End Function

    Public Function Atualizada(Tabela As String) As Dictionary(Of String, Object)
        Return Valores(Comandos.FindIndex(Function(C) C.StartsWith("UPDATE [dbo].[" & Tabela & "]")))
    End Function

    ''' <summary>The rows the server holds, by table.</summary>
    Public Property Linhas As New Dictionary(Of String, IEnumerable)
    Private _Ultima_Chave As Integer
    Private ReadOnly _Apagadas As New HashSet(Of String)

    Public Sub New()
        Versao_Fixa.Registrar()
        DbInterception.Add(Me)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        DbInterception.Remove(Me)
    End Sub

    Private Shared Function E_Sem_Servidor(Conexao As DbConnection) As Boolean
        Return Conexao IsNot Nothing AndAlso Conexao.DataSource = "sem_servidor"
    End Function

    Public Sub ReaderExecuting(command As DbCommand, interceptionContext As DbCommandInterceptionContext(Of DbDataReader)) Implements IDbCommandInterceptor.ReaderExecuting
        If Not E_Sem_Servidor(command.Connection) Then Exit Sub
        Guardar(command)
        interceptionContext.Result = Resposta(command.CommandText)
    End Sub

    Private Sub Guardar(Comando As DbCommand)
        Comandos.Add(Comando.CommandText)
        Dim Parametros = Comando.Parameters.Cast(Of DbParameter)().ToDictionary(Function(P) "@" & P.ParameterName.TrimStart("@"c), Function(P) P.Value)
        Dim Insercao = Regex.Match(Comando.CommandText, "^INSERT \[dbo\]\.\[\w+\]\((.*?)\)\s*VALUES \((.*?)\)", RegexOptions.Singleline)
        If Not Insercao.Success Then
            Valores.Add(Parametros)
            Exit Sub
        End If
        ' An insert's values by the columns they go to.
        Dim Colunas = Regex.Matches(Insercao.Groups(1).Value, "\[(\w+)\]").Cast(Of Match)().Select(Function(C) C.Groups(1).Value).ToList()
        Dim Dados = Insercao.Groups(2).Value.Split(","c).Select(Function(D) D.Trim()).ToList()
        Valores.Add(Colunas.Select(Function(C, I) New With {C, .Valor = If(Parametros.ContainsKey(Dados(I)), Parametros(Dados(I)), Nothing)}).ToDictionary(Function(C) C.C, Function(C) C.Valor))
    End Sub

    ''' <summary>No rows; an aggregate (Sum, Any ...) reads its one row: nothing summed (NULL), nothing found (False); an insert its new key.</summary>
    Private Function Resposta(Sql As String) As DbDataReader
        Dim Tabela As New DataTable
        If Sql.StartsWith("INSERT") Then
            Tabela.Columns.Add("Ordem", GetType(Integer))
            _Ultima_Chave += 1
            Tabela.Rows.Add(_Ultima_Chave)
            Valores.Last()("Ordem") = _Ultima_Chave
        ElseIf Sql.StartsWith("SELECT " & vbCrLf & "    CASE WHEN ( EXISTS") Then
            Tabela.Columns.Add("C1", GetType(Boolean))
            Tabela.Rows.Add(False)
        ElseIf Sql = "SELECT GETDATE()" Then
            Tabela.Columns.Add("C1", GetType(Date))
            Tabela.Rows.Add(Date.Now)
        ElseIf Sql.StartsWith("SELECT " & vbCrLf & "    [GroupBy1].[A1] AS [C1]") Then
            Tabela.Columns.Add("C1")
            Tabela.Rows.Add(DBNull.Value)
        Else
            Dim Lida = Regex.Match(Sql, "FROM\s+\[dbo\]\.\[(\w+)\] AS \[Extent1\]")
            Dim Chave = Lida.Groups(1).Value & If(Sql.Contains(" JOIN "), " JOIN", "")
            If Lida.Success AndAlso Linhas.ContainsKey(Chave) Then Preencher(Tabela, Sql, Linhas(Chave).Cast(Of Object)().Where(Function(L) Not _Apagadas.Contains(Lida.Groups(1).Value & " " & CStr(L.GetType().GetProperty("Ordem")?.GetValue(L)))).ToList())
        End If
        Return Tabela.CreateDataReader()
    End Function

    ''' <summary>The rows in the columns the query selects, each from the row's property of its name (one EF names itself, 1).</summary>
    Private Shared Sub Preencher(Tabela As DataTable, Sql As String, Dados As List(Of Object))
        If Dados.Count = 0 Then Exit Sub
        Dim Colunas As New List(Of Reflection.PropertyInfo)
        For Each Nome In Regex.Matches(Sql.Substring(0, Sql.IndexOf("FROM ")), "AS \[(\w+)\]").Cast(Of Match)().Select(Function(C) C.Groups(1).Value)
            Dim Propriedade = Dados(0).GetType().GetProperty(Nome)
            Dim Tipo = If(Propriedade Is Nothing, GetType(Integer), Propriedade.PropertyType)
            Tabela.Columns.Add(Nome, If(Nullable.GetUnderlyingType(Tipo), Tipo))
            Colunas.Add(Propriedade)
        Next
        For Each Linha In Dados
            Tabela.Rows.Add(Colunas.Select(Function(C) If(C Is Nothing, 1, If(C.GetValue(Linha), DBNull.Value))).ToArray())
        Next
    End Sub

    ''' <summary>The check that the database exists.</summary>
    Public Sub ScalarExecuting(command As DbCommand, interceptionContext As DbCommandInterceptionContext(Of Object)) Implements IDbCommandInterceptor.ScalarExecuting
        If E_Sem_Servidor(command.Connection) Then interceptionContext.Result = 1
    End Sub

    Public Sub Opening(connection As DbConnection, interceptionContext As DbConnectionInterceptionContext) Implements IDbConnectionInterceptor.Opening
        If E_Sem_Servidor(connection) Then interceptionContext.SuppressExecution()
    End Sub

    Public Sub StateGetting(connection As DbConnection, interceptionContext As DbConnectionInterceptionContext(Of ConnectionState)) Implements IDbConnectionInterceptor.StateGetting
        If E_Sem_Servidor(connection) Then interceptionContext.Result = ConnectionState.Open
    End Sub

    ''' <summary>An update, a delete or an insert of a given key, taken as done.</summary>
    Public Sub NonQueryExecuting(command As DbCommand, interceptionContext As DbCommandInterceptionContext(Of Integer)) Implements IDbCommandInterceptor.NonQueryExecuting
        If Not E_Sem_Servidor(command.Connection) Then Exit Sub
        Guardar(command)
        Dim Apagada = Regex.Match(command.CommandText, "^DELETE \[dbo\]\.\[(\w+)\]\s*WHERE \(\[Ordem\] = @0\)")
        If Apagada.Success Then _Apagadas.Add(Apagada.Groups(1).Value & " " & CStr(Valores.Last()("@0")))
        interceptionContext.Result = 1
    End Sub

    ''' <summary>A save's transaction, which the server never sees: SqlClient's own, open, with its end taken as done.</summary>
    Public Sub BeginningTransaction(connection As DbConnection, interceptionContext As BeginTransactionInterceptionContext) Implements IDbConnectionInterceptor.BeginningTransaction
        If Not E_Sem_Servidor(connection) Then Exit Sub
        Dim Campos = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
        Dim Tipo = GetType(SqlClient.SqlTransaction), Transacao = FormatterServices.GetUninitializedObject(Tipo)
        Dim Campo_Interna = Tipo.GetField("_internalTransaction", Campos), Interna = FormatterServices.GetUninitializedObject(Campo_Interna.FieldType)
        Dim Estado = Campo_Interna.FieldType.GetField("_transactionState", Campos)
        Estado.SetValue(Interna, [Enum].ToObject(Estado.FieldType, 1))
        Campo_Interna.SetValue(Transacao, Interna)
        Tipo.GetField("_connection", Campos).SetValue(Transacao, connection)
        interceptionContext.Result = DirectCast(Transacao, DbTransaction)
    End Sub

    Private Shared Sub Terminar(transaction As DbTransaction, interceptionContext As DbTransactionInterceptionContext)
        If E_Sem_Servidor(transaction.Connection) Then interceptionContext.SuppressExecution()
    End Sub

    Public Sub Committing(transaction As DbTransaction, interceptionContext As DbTransactionInterceptionContext) Implements IDbTransactionInterceptor.Committing
        Terminar(transaction, interceptionContext)
    End Sub

    Public Sub RollingBack(transaction As DbTransaction, interceptionContext As DbTransactionInterceptionContext) Implements IDbTransactionInterceptor.RollingBack
        Terminar(transaction, interceptionContext)
    End Sub

    Public Sub Disposing(transaction As DbTransaction, interceptionContext As DbTransactionInterceptionContext) Implements IDbTransactionInterceptor.Disposing
        Terminar(transaction, interceptionContext)
    End Sub

#Region "Left as they are"
    Public Sub Committed(transaction As DbTransaction, interceptionContext As DbTransactionInterceptionContext) Implements IDbTransactionInterceptor.Committed
    End Sub
    Public Sub RolledBack(transaction As DbTransaction, interceptionContext As DbTransactionInterceptionContext) Implements IDbTransactionInterceptor.RolledBack
    End Sub
    Public Sub Disposed(transaction As DbTransaction, interceptionContext As DbTransactionInterceptionContext) Implements IDbTransactionInterceptor.Disposed
    End Sub
    Public Sub ConnectionGetting(transaction As DbTransaction, interceptionContext As DbTransactionInterceptionContext(Of DbConnection)) Implements IDbTransactionInterceptor.ConnectionGetting
    End Sub
    Public Sub ConnectionGot(transaction As DbTransaction, interceptionContext As DbTransactionInterceptionContext(Of DbConnection)) Implements IDbTransactionInterceptor.ConnectionGot
    End Sub
    Public Sub IsolationLevelGetting(transaction As DbTransaction, interceptionContext As DbTransactionInterceptionContext(Of IsolationLevel)) Implements IDbTransactionInterceptor.IsolationLevelGetting
    End Sub
    Public Sub IsolationLevelGot(transaction As DbTransaction, interceptionContext As DbTransactionInterceptionContext(Of IsolationLevel)) Implements IDbTransactionInterceptor.IsolationLevelGot
    End Sub
    Public Sub EnlistingTransaction(connection As DbConnection, interceptionContext As EnlistTransactionInterceptionContext) Implements IDbConnectionInterceptor.EnlistingTransaction
    End Sub
    Public Sub ServerVersionGetting(connection As DbConnection, interceptionContext As DbConnectionInterceptionContext(Of String)) Implements IDbConnectionInterceptor.ServerVersionGetting
    End Sub
    Public Sub Closing(connection As DbConnection, interceptionContext As DbConnectionInterceptionContext) Implements IDbConnectionInterceptor.Closing
    End Sub
    Public Sub ReaderExecuted(command As DbCommand, interceptionContext As DbCommandInterceptionContext(Of DbDataReader)) Implements IDbCommandInterceptor.ReaderExecuted
    End Sub
    Public Sub NonQueryExecuted(command As DbCommand, interceptionContext As DbCommandInterceptionContext(Of Integer)) Implements IDbCommandInterceptor.NonQueryExecuted
    End Sub
    Public Sub ScalarExecuted(command As DbCommand, interceptionContext As DbCommandInterceptionContext(Of Object)) Implements IDbCommandInterceptor.ScalarExecuted
    End Sub
    Public Sub BeganTransaction(connection As DbConnection, interceptionContext As BeginTransactionInterceptionContext) Implements IDbConnectionInterceptor.BeganTransaction
    End Sub
    Public Sub Closed(connection As DbConnection, interceptionContext As DbConnectionInterceptionContext) Implements IDbConnectionInterceptor.Closed
    End Sub
    Public Sub ConnectionStringGetting(connection As DbConnection, interceptionContext As DbConnectionInterceptionContext(Of String)) Implements IDbConnectionInterceptor.ConnectionStringGetting
    End Sub
    Public Sub ConnectionStringGot(connection As DbConnection, interceptionContext As DbConnectionInterceptionContext(Of String)) Implements IDbConnectionInterceptor.ConnectionStringGot
    End Sub
    Public Sub ConnectionStringSetting(connection As DbConnection, interceptionContext As DbConnectionPropertyInterceptionContext(Of String)) Implements IDbConnectionInterceptor.ConnectionStringSetting
    End Sub
    Public Sub ConnectionStringSet(connection As DbConnection, interceptionContext As DbConnectionPropertyInterceptionContext(Of String)) Implements IDbConnectionInterceptor.ConnectionStringSet
    End Sub
    Public Sub ConnectionTimeoutGetting(connection As DbConnection, interceptionContext As DbConnectionInterceptionContext(Of Integer)) Implements IDbConnectionInterceptor.ConnectionTimeoutGetting
    End Sub
    Public Sub ConnectionTimeoutGot(connection As DbConnection, interceptionContext As DbConnectionInterceptionContext(Of Integer)) Implements IDbConnectionInterceptor.ConnectionTimeoutGot
    End Sub
    Public Sub DatabaseGetting(connection As DbConnection, interceptionContext As DbConnectionInterceptionContext(Of String)) Implements IDbConnectionInterceptor.DatabaseGetting
    End Sub
    Public Sub DatabaseGot(connection As DbConnection, interceptionContext As DbConnectionInterceptionContext(Of String)) Implements IDbConnectionInterceptor.DatabaseGot
    End Sub
    Public Sub DataSourceGetting(connection As DbConnection, interceptionContext As DbConnectionInterceptionContext(Of String)) Implements IDbConnectionInterceptor.DataSourceGetting
    End Sub
    Public Sub DataSourceGot(connection As DbConnection, interceptionContext As DbConnectionInterceptionContext(Of String)) Implements IDbConnectionInterceptor.DataSourceGot
    End Sub
    Public Sub Disposing(connection As DbConnection, interceptionContext As DbConnectionInterceptionContext) Implements IDbConnectionInterceptor.Disposing
    End Sub
    Public Sub Disposed(connection As DbConnection, interceptionContext As DbConnectionInterceptionContext) Implements IDbConnectionInterceptor.Disposed
    End Sub
    Public Sub EnlistedTransaction(connection As DbConnection, interceptionContext As EnlistTransactionInterceptionContext) Implements IDbConnectionInterceptor.EnlistedTransaction
    End Sub
    Public Sub Opened(connection As DbConnection, interceptionContext As DbConnectionInterceptionContext) Implements IDbConnectionInterceptor.Opened
    End Sub
    Public Sub ServerVersionGot(connection As DbConnection, interceptionContext As DbConnectionInterceptionContext(Of String)) Implements IDbConnectionInterceptor.ServerVersionGot
    End Sub
    Public Sub StateGot(connection As DbConnection, interceptionContext As DbConnectionInterceptionContext(Of ConnectionState)) Implements IDbConnectionInterceptor.StateGot
    End Sub
#End Region

End Class
