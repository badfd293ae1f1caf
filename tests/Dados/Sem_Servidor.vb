Imports System.Data.Common
Imports System.Data.Entity.Infrastructure
Imports System.Data.Entity.Infrastructure.Interception
Imports S9_Classe_Dados

''' <summary>
''' Runs the program's own data access with no server: while it is in use, a connection to the server "sem_servidor"
''' (Conexao) is taken as open and its database as existing; every query Entity Framework sends on it is kept in
''' Comandos, as SQL Server would get it, and answered with no rows.
''' </summary>
Public Class Sem_Servidor
    Implements IDbConnectionInterceptor, IDbCommandInterceptor, IDisposable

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
        Comandos.Add(command.CommandText)
        interceptionContext.Result = Resposta(command.CommandText)
    End Sub

    ''' <summary>No rows; an aggregate (Sum, Any ...) reads its one row: nothing summed (NULL), nothing found (False).</summary>
    Private Shared Function Resposta(Sql As String) As DbDataReader
        Dim Tabela As New DataTable
        If Sql.StartsWith("SELECT " & vbCrLf & "    CASE WHEN ( EXISTS") Then
            Tabela.Columns.Add("C1", GetType(Boolean))
            Tabela.Rows.Add(False)
        ElseIf Sql.StartsWith("SELECT " & vbCrLf & "    [GroupBy1].[A1] AS [C1]") Then
            Tabela.Columns.Add("C1")
            Tabela.Rows.Add(DBNull.Value)
        End If
        Return Tabela.CreateDataReader()
    End Function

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

#Region "Left as they are"
    Public Sub BeginningTransaction(connection As DbConnection, interceptionContext As BeginTransactionInterceptionContext) Implements IDbConnectionInterceptor.BeginningTransaction
    End Sub
    Public Sub ServerVersionGetting(connection As DbConnection, interceptionContext As DbConnectionInterceptionContext(Of String)) Implements IDbConnectionInterceptor.ServerVersionGetting
    End Sub
    Public Sub Closing(connection As DbConnection, interceptionContext As DbConnectionInterceptionContext) Implements IDbConnectionInterceptor.Closing
    End Sub
    Public Sub NonQueryExecuting(command As DbCommand, interceptionContext As DbCommandInterceptionContext(Of Integer)) Implements IDbCommandInterceptor.NonQueryExecuting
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
    Public Sub EnlistingTransaction(connection As DbConnection, interceptionContext As EnlistTransactionInterceptionContext) Implements IDbConnectionInterceptor.EnlistingTransaction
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
