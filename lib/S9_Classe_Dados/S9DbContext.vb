Imports System.Data.Common
Imports System.Data.Entity
Imports System.Data.Entity.ModelConfiguration.Conventions
Imports JaltaRio_Classe_Dados

''' <summary>
''' The Entity Framework context of the database: every entity of this library is a table of
''' the same name whose key is Ordem. Open it with Conectar.
''' </summary>
Partial Public Class S9DbContext
    Inherits DbContext

    ''' <summary>
    ''' Which data a search reads (the searches of the basic tables take it as a setting). The
    ''' two Linq_Select values are added to another one to choose how the search projects its
    ''' fields.
    ''' </summary>
    <Flags>
    Public Enum Modelo_Base
        Principal = 0
        Padrao = 1
        Geral = 2
        Basicos = 4
        Enterprise = 8
        Ficha_Funcionario = 16
        S9_Cidades = 32
        S9_OPERACAO = 64
        Sqlite = 128
        TRES = 256
        Campos_Validos_Linq_Select = 512
        Ignorar_Validos_Linq_Select = 1024
    End Enum

    ' Connections whose database was already checked (and created when missing) in this run.
    Private Shared ReadOnly _Bases_Verificadas As New HashSet(Of String)

    Shared Sub New()
        ' The schema is created by Conectar (Criar_Base), never by a first query.
        Database.SetInitializer(Of S9DbContext)(Nothing)
    End Sub

    Public Sub New(Conexao As String)
        MyBase.New(New SqlClient.SqlConnection(Conexao), True)
    End Sub

    Public Sub New(Conexao As DbConnection, Dono_Da_Conexao As Boolean)
        MyBase.New(Conexao, Dono_Da_Conexao)
    End Sub

    ''' <summary>The file of identification passed to Conectar.</summary>
    Public Property Caminho_ArqID As String

    ''' <summary>The data this context was opened for (Conectar).</summary>
    Public Property Modelo As Modelo_Base

    Public Overridable Property Movimento_Ordem_Servico_Detalhe As DbSet(Of Movimento_Ordem_Servico_Detalhe)

    ''' <summary>
    ''' Opens a context on the connection string. With Criar_Base, a database that does not exist
    ''' yet is created with the tables of the model (checked once per connection in a run).
    ''' </summary>
    Public Shared Function Conectar(Conexao As String, Caminho_ArqID As String, Optional Criar_Base As Boolean = True, Optional Modelo As Modelo_Base = Modelo_Base.Principal) As S9DbContext
        If String.IsNullOrWhiteSpace(Conexao) Then Throw New ArgumentException("Nenhuma conexão com o banco de dados foi configurada.", NameOf(Conexao))
        Dim Contexto As New S9DbContext(Conexao) With {.Caminho_ArqID = Caminho_ArqID, .Modelo = Modelo}
        If Criar_Base Then Contexto.Verificar_Base(Conexao)
        Return Contexto
    End Function

    ''' <summary>
    ''' Opens a context on a connection the caller made; the context closes it when disposed.
    ''' </summary>
    Public Shared Function Conectar(Conexao As DbConnection, Caminho_ArqID As String) As S9DbContext
        Return New S9DbContext(Conexao, True) With {.Caminho_ArqID = Caminho_ArqID}
    End Function

    Private Sub Verificar_Base(Conexao As String)
        SyncLock _Bases_Verificadas
            If _Bases_Verificadas.Contains(Conexao) Then Exit Sub
            If Database.CreateIfNotExists() Then
                For Each Gatilho In Gatilhos
                    Database.ExecuteSqlCommand(Gatilho)
                Next
            End If
            _Bases_Verificadas.Add(Conexao)
        End SyncLock
    End Sub

    ''' <summary>
    ''' The triggers the screens' SQL names, created with the tables: tg_Prod_Serv_Invalido refuses the deletion of a
    ''' product, which only the product register does, with the trigger disabled for it (DISABLE / ENABLE TRIGGER).
    ''' </summary>
    Public Shared ReadOnly Property Gatilhos As String() = {
        "CREATE TRIGGER tg_Prod_Serv_Invalido ON Prod_Serv INSTEAD OF DELETE AS RAISERROR(N'Um produto só pode ser apagado pelo seu cadastro.', 16, 1)"}

    ''' <summary>The date and time of the database server.</summary>
    Public Function MSSQL_GetDate() As Date
        Return Database.SqlQuery(Of Date)("SELECT GETDATE()").Single()
    End Function

    ''' <summary>
    ''' The entities of this library: the row classes derived from BindableBase, with a key
    ''' Ordem. A row class that others derive from (a search row such as Cli_For_Movimento) is
    ''' no table: its properties are columns of the tables of the classes derived from it.
    ''' </summary>
    Public Shared Function Tipos_Entidades() As IEnumerable(Of Type)
        Dim Linhas = (From Tipo In GetType(S9DbContext).Assembly.GetTypes()
                      Where Tipo.IsClass AndAlso Not Tipo.IsAbstract AndAlso Not Tipo.IsNested AndAlso E_Linha(Tipo)).ToList()
        Return Linhas.Where(Function(Tipo) Not Linhas.Any(Function(Outro) Outro.BaseType Is Tipo)).ToList()
    End Function

    Private Shared Function E_Linha(Tipo As Type) As Boolean
        If Tipo.GetProperty("Ordem") Is Nothing Then Return False
        Dim Base = Tipo
        While Base IsNot Nothing AndAlso Base IsNot GetType(BindableBase)
            If Base.IsGenericType OrElse Base.Assembly IsNot GetType(S9DbContext).Assembly Then Return False
            Base = Base.BaseType
        End While
        Return Base IsNot Nothing
    End Function

    Protected Overrides Sub OnModelCreating(Modelo As DbModelBuilder)
        ' Tables are named exactly as the classes.
        Modelo.Conventions.Remove(Of PluralizingTableNameConvention)()
        For Each Tipo In Tipos_Entidades()
            Modelo.RegisterEntityType(Tipo)
        Next
        Modelo.Types().Configure(Sub(Tabela) Tabela.HasKey("Ordem"))
        ' A movement's search row carries the movement's key (the searches open the movement by it).
        Modelo.Entity(Of View_Movimento_Pesquisa)().Property(Function(V) V.Ordem).HasDatabaseGeneratedOption(ComponentModel.DataAnnotations.Schema.DatabaseGeneratedOption.None)
        ' datetime2 holds every Date value, the empty one included.
        Modelo.Properties(Of DateTime)().Configure(Sub(Campo) Campo.HasColumnType("datetime2"))
        ' Quantities are typed with 3 decimals (N3: compositions, weighed products, counts, fractions), unit prices and
        ' costs with 4 (N4); other amounts are money, with 2.
        Dim Quantidades = {"Quantidade", "Qtde_", "Qtd_", "Saldo", "Estoque_"}
        Dim Unitarios = {"Preco", "Preco_Unitario", "Valor_Un", "Preco_Custo", "Preco_Custo_Medio", "Compra_Preco_Lista"}
        Modelo.Properties(Of Decimal)().Where(Function(P) Quantidades.Any(Function(Q) P.Name.StartsWith(Q)) AndAlso Not P.Name.EndsWith("Casas_Decimais")).Configure(Sub(Campo) Campo.HasPrecision(18, 3))
        Modelo.Properties(Of Decimal)().Where(Function(P) Unitarios.Contains(P.Name)).Configure(Sub(Campo) Campo.HasPrecision(18, 4))
        ' A price table released to an employee: a row per table (Ordem, the table's) and employee.
        Modelo.Entity(Of View_Funcionarios_Tab_Bloqueadas_Tabelas_Preco)().HasKey(Function(T) New With {T.Ordem, T.Ordem_Funcionario})
    End Sub

End Class
