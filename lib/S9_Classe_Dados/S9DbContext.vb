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
                For Each Visao In Visoes
                    Database.ExecuteSqlCommand("DROP TABLE " & Visao.Split(" "c)(2))
                    Database.ExecuteSqlCommand(Visao)
                Next
                Gravar_Dados_Iniciais()
                Criar_Plano_Contas_Fixos()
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

    ''' <summary>
    ''' The rows the screens only read, made from the tables the program writes (among them the grade, messages and items
    ''' read under another name than the one they are written under): each is created as a view of the same name and
    ''' columns in place of the table the model made (Verificar_Base). A bank entry is listed as an account not yet
    ''' identified; a product's lots by the branches they moved in, with the balance the effected items of each leave, and
    ''' its serial numbers by the branch that has them in stock.
    ''' </summary>
    Public Shared ReadOnly Property Visoes As String() = {
        "CREATE VIEW View_Financeiro_Contas_Busca AS SELECT C.Ordem, C.Cartao_Numero, C.Cheque_Numero, F.Cidade_Cob AS Cidade_Cli_For_Cob, C.Codigo_Administradoras_Cartao, " &
            "F.Codigo AS Codigo_Cliente, C.Codigo_Tipo_Conta, C.Data_Emissao, C.Data_Vencimento, C.Descricao, C.Ordem_Caixa, C.Ordem_Cli_For, C.Ordem_Financeiro_Relacao, " &
            "C.Ordem_Fornecedor_Custodia_Desconto, C.Ordem_Lancamento_Bancario, C.Ordem_Renegociado_Agrupado, C.Pagar_Receber, C.Situacao, C.Tag, C.Tela_Origem, C.Tipo, " &
            "C.Tipo_Conta, C.Tipo_Recebido_Pago, C.Valor_Base, C.Valor_Taxa, C.Valor_Total, C.Valor_Total_Cobrado, C.Valor_Juros, C.Ordem_Conta_Bancaria " &
            "FROM Financeiro_Contas C LEFT JOIN Cli_For F ON F.Ordem = C.Ordem_Cli_For",
        "CREATE VIEW View_Financeiro_Contas_Detalhes AS SELECT C.Ordem, F.Cidade_Cob AS Cidade_Cli_For_Cob, C.Ordem_Lancamento_Bancario, C.Ordem_Pai, " &
            "ISNULL(C.Ordem_Renegociado_Agrupado, 0) AS Ordem_Renegociado_Agrupado, C.Ordem_Cli_For, C.Ordem_Filial, C.Ordem_Vendedor1, C.Ordem_Vendedor2, C.Ordem_Financeiro_Relacao " &
            "FROM Financeiro_Contas C LEFT JOIN Cli_For F ON F.Ordem = C.Ordem_Cli_For",
        "CREATE VIEW View_Financeiro_Contas_Bancarias_Lancamentos AS SELECT L.Ordem, L.Tela_Origem, L.Ordem_Conta_Bancaria, B.Codigo AS Codigo_Conta_Bancaria, " &
            "B.Nome AS Nome_Conta_Bancaria, L.Ordem_Filial, L.Ordem_Cli_For, L.Data_Emissao, L.Data_Gravacao, L.Numero_Documento, L.Tipo_Documento, L.Descricao, L.Valor, " &
            "L.Credito_Debito, L.Consolidado, NULL AS Cartao_Numero, L.Cheque_Numero, NULL AS Codigo_Administradoras_Cartao, NULL AS Codigo_Cliente, " &
            "NULL AS Codigo_Tipo_Conta, NULL AS Data_Vencimento, 0 AS Ordem_Caixa, 0 AS Ordem_Financeiro_Relacao, 0 AS Ordem_Fornecedor_Custodia_Desconto, " &
            "NULL AS Ordem_Renegociado_Agrupado, NULL AS Pagar_Receber, NULL AS Situacao, NULL AS Tag, NULL AS Tipo, NULL AS Tipo_Conta, NULL AS Tipo_Recebido_Pago, " &
            "CAST(0 AS decimal(18, 2)) AS Valor_Taxa, CAST(0 AS decimal(18, 2)) AS Valor_Juros, L.Ordem AS Ordem_Lancamento_Bancario, L.Valor AS Valor_Base, " &
            "L.Valor AS Valor_Total, L.Valor AS Valor_Total_Cobrado " &
            "FROM Financeiro_Contas_Bancarias_Lancamentos L LEFT JOIN Contas_Bancarias B ON B.Ordem = L.Ordem_Conta_Bancaria",
        "CREATE VIEW View_Funcionarios_Operacoes_Entrada AS SELECT R.Ordem, O.Codigo AS Codigo_Operacao, O.Nome AS Nome_Operacao, R.Ordem_Funcionario, R.Ordem_Operacao " &
            "FROM Funcionarios_Operacoes R JOIN Operacoes O ON O.Ordem = R.Ordem_Operacao WHERE O.Entrada_Saida = 'E'",
        "CREATE VIEW View_Funcionarios_Operacoes_Saida AS SELECT R.Ordem, O.Codigo AS Codigo_Operacao, O.Nome AS Nome_Operacao, R.Ordem_Funcionario, R.Ordem_Operacao " &
            "FROM Funcionarios_Operacoes R JOIN Operacoes O ON O.Ordem = R.Ordem_Operacao WHERE O.Entrada_Saida = 'S'",
        "CREATE VIEW View_Entrega_Futura_Historico AS SELECT I.Ordem, CAST(CASE WHEN V.Situacao_VEF = '1' THEN 1 ELSE 0 END AS bit) AS Concluido, " &
            "CAST(I.Numero_Linha AS nvarchar(10)) AS Numero_Linha, I.Ordem_Cor, I.Ordem_Edicao, I.Ordem_Prod_Serv, I.Ordem_Tamanho, V.Sequencia, " &
            "M.Data, M.Sequencia AS Sequencia_Entrega, I.Quantidade " &
            "FROM View_Movimento_Prod_Serv I JOIN Movimento M ON M.Ordem = I.Ordem_Movimento JOIN Movimento V ON V.Ordem = M.Ordem_Movimento_Referenciado " &
            "WHERE M.Tipo_Operacao IN ('EVF', 'CVE') AND M.Apagado = 0 AND I.Linha_Excluida = 0",
        "CREATE VIEW View_Frete_Transporte_Transportadora AS SELECT F.Ordem, F.Codigo, F.Nome, ISNULL(T.Ordem_Cli_For, 0) AS Ordem_Cli_For " &
            "FROM Frete F LEFT JOIN Frete_Transportadora T ON T.Ordem_Frete = F.Ordem WHERE F.Tipo_Transporte = 'T'",
        "CREATE VIEW View_Plano_Contas2 AS SELECT P.Ordem, P.Codigo, P.Nome, U.Nome AS Nome_Plano_Contas1 FROM Plano_Contas2 P LEFT JOIN Plano_Contas1 U ON U.Ordem = P.Ordem_Plano_Contas1",
        "CREATE VIEW View_Plano_Contas3 AS SELECT P.Ordem, P.Codigo, P.Rec_Desp, P.Nome FROM Plano_Contas3 P",
        "CREATE VIEW View_Prod_Serv_Fracionamento AS SELECT F.Ordem, P.Codigo AS Codigo_Prod_Serv_Fracionado, F.Ordem_Prod_Serv_Fracionado, F.Ordem_Prod_Serv, " &
            "P.Nome AS Nome_Prod_Serv_Fracionado, F.Quantidade, F.Casas_Decimais FROM Prod_Serv_Fracionamento F LEFT JOIN Prod_Serv P ON P.Ordem = F.Ordem_Prod_Serv_Fracionado",
        "CREATE VIEW View_Prod_Serv_Similares AS SELECT S.Ordem, S.Ordem_Prod_Serv, S.Ordem_Prod_Serv_Similar, P.Codigo, P.Nome " &
            "FROM Prod_Serv_Similares S LEFT JOIN Prod_Serv P ON P.Ordem = S.Ordem_Prod_Serv_Similar",
        "CREATE VIEW View_Prod_Serv_Promocional AS SELECT R.Ordem, F.Nome AS Nome_Filial, T.Nome AS Nome_Tabela, R.Ordem_Prod_Serv, R.Ordem_Filial, R.Ordem_Tabela_Preco, " &
            "R.Data_Inicial, R.Data_Final, R.Preco FROM Prod_Serv_Promocao R LEFT JOIN Filiais F ON F.Ordem = R.Ordem_Filial LEFT JOIN Tabelas_Preco T ON T.Ordem = R.Ordem_Tabela_Preco",
        "CREATE VIEW View_Prod_Serv_Lotes AS SELECT L.Ordem, L.Data_Fabricacao, L.Data_Validade, L.Lote, ISNULL(M.Ordem_Filial, 0) AS Ordem_Filial, L.Ordem_Prod_Serv, " &
            "ISNULL(SUM(CASE WHEN I.Linha_Excluida = 1 THEN 0 WHEN M.Entrada_Saida = 'E' THEN X.Estoque_Efetivado ELSE -X.Estoque_Efetivado END), 0) AS Quantidade " &
            "FROM Prod_Serv_Lote L LEFT JOIN View_Movimento_Prod_Serv_Lote X ON X.Ordem_Prod_Serv_Lote = L.Ordem " &
            "LEFT JOIN View_Movimento_Prod_Serv I ON I.Ordem = X.Ordem_Movimento_Prod_Serv LEFT JOIN Movimento M ON M.Ordem = I.Ordem_Movimento " &
            "GROUP BY L.Ordem, L.Data_Fabricacao, L.Data_Validade, L.Lote, M.Ordem_Filial, L.Ordem_Prod_Serv",
        "CREATE VIEW View_Prod_Serv_Series AS SELECT S.Ordem, S.Serie, ISNULL(S.Ordem_Prod_Serv, 0) AS Ordem_Prod_Serv, M.Ordem_Filial " &
            "FROM Prod_Serv_Serie S JOIN View_Movimento_Prod_Serv_Serie X ON X.Ordem_Prod_Serv_Serie = S.Ordem JOIN View_Movimento_Prod_Serv I ON I.Ordem = X.Ordem_Movimento_Prod_Serv " &
            "JOIN Movimento M ON M.Ordem = I.Ordem_Movimento WHERE X.Estoque_Efetivado <> 0 AND I.Linha_Excluida = 0 " &
            "GROUP BY S.Ordem, S.Serie, S.Ordem_Prod_Serv, M.Ordem_Filial HAVING SUM(CASE WHEN M.Entrada_Saida = 'E' THEN 1 ELSE -1 END) > 0",
        "CREATE VIEW Prod_Serv_Grade AS SELECT G.Ordem, CAST(0 AS bit) AS Bloqueado_Movimento, G.Codigo, G.Ordem_Cor, G.Ordem_Prod_Serv, G.Ordem_Tamanho FROM View_Prod_Serv_Grade G",
        "CREATE VIEW Mensagens AS SELECT M.Ordem, M.Ordem_Funcionario, M.Texto_RTF FROM View_Mensagens M",
        "CREATE VIEW Movimento_Prod_Serv AS SELECT I.Ordem, I.Ordem_Movimento, I.Ordem_Vendedor FROM View_Movimento_Prod_Serv I",
        "CREATE VIEW Contas_Consumo_Detalhe AS SELECT C.Ordem, C.NF_Numero, C.Data_Emissao, C.Data_Entrada, C.Tipo_Consumo, F.Nome AS Nome_Fornecedor, C.Valor_Nota, " &
            "C.Ordem_Cli_For FROM Contas_Consumo C LEFT JOIN Cli_For F ON F.Ordem = C.Ordem_Cli_For",
        "CREATE VIEW Movimento_Ordem_Servico_Detalhe AS SELECT O.Ordem, F.Codigo, F.Nome, O.Ordem_Movimento, O.Empresa, O.Filial " &
            "FROM Movimento_Ordem_Servico O LEFT JOIN Movimento M ON M.Ordem = O.Ordem_Movimento LEFT JOIN Cli_For F ON F.Ordem = M.Ordem_Cli_For"}

    ''' <summary>
    ''' The plainest rows the jobs need of the tables no screen registers, written with a new database: the bank whose slips
    ''' the program lays out (Santander, 033), Brazil (1058) and the real, three sizes and two colours for the grades, and a
    ''' general location, department and mailing group.
    ''' </summary>
    Private Sub Gravar_Dados_Iniciais()
        [Set](Of Bancos)().Add(New Bancos With {.Codigo = "033", .Nome = "Banco Santander"})
        [Set](Of Paises)().Add(New Paises With {.Codigo = "1058", .Nome = "Brasil"})
        [Set](Of Moedas)().Add(New Moedas With {.Codigo = 1, .Nome = "Real", .Simbolo = "R$"})
        [Set](Of Tamanhos)().AddRange({"P", "M", "G"}.Select(Function(Nome, I) New Tamanhos With {.Codigo = CStr(I + 1), .Nome = Nome}))
        [Set](Of Cores)().AddRange({"Branco", "Preto"}.Select(Function(Nome, I) New Cores With {.Codigo = CStr(I + 1), .Nome = Nome}))
        [Set](Of Localizacoes)().Add(New Localizacoes With {.Codigo = "1", .Nome = "Geral"})
        [Set](Of Departamentos)().Add(New Departamentos With {.Codigo = "1", .Nome = "Geral"})
        [Set](Of Grupos_Mala)().Add(New Grupos_Mala With {.Codigo = "1", .Nome = "Geral"})
        SaveChanges()
    End Sub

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
        ' So does a service order's data: the screens open an order (Movimento_Ordem_Servico_Detalhe.Ordem) as its movement.
        Modelo.Entity(Of Movimento_Ordem_Servico)().Property(Function(O) O.Ordem).HasDatabaseGeneratedOption(ComponentModel.DataAnnotations.Schema.DatabaseGeneratedOption.None)
        ' datetime2 holds every Date value, the empty one included.
        Modelo.Properties(Of DateTime)().Configure(Sub(Campo) Campo.HasColumnType("datetime2"))
        ' Quantities are typed with 3 decimals (N3: compositions, weighed products, counts, fractions), unit prices,
        ' costs and currency quotes with 4 (N4); other amounts are money, with 2.
        Dim Quantidades = {"Quantidade", "Qtde_", "Qtd_", "Saldo", "Estoque_", "Diferenca"}
        Dim Unitarios = {"Preco", "Preco_Unitario", "Valor_Un", "Preco_Custo", "Preco_Custo_Medio", "Compra_Preco_Lista", "Cotacao"}
        Modelo.Properties(Of Decimal)().Where(Function(P) Quantidades.Any(Function(Q) P.Name.StartsWith(Q)) AndAlso Not P.Name.EndsWith("Casas_Decimais")).Configure(Sub(Campo) Campo.HasPrecision(18, 3))
        Modelo.Properties(Of Decimal)().Where(Function(P) Unitarios.Contains(P.Name)).Configure(Sub(Campo) Campo.HasPrecision(18, 4))
        ' An item's lots and serial numbers are joined to it by Ordem_Movimento_Prod_Serv, which the stock and the reports join on.
        Modelo.Entity(Of View_Movimento_Prod_Serv)().HasMany(Function(I) I.NView_Movimento_Prod_Serv_Lote).WithRequired().HasForeignKey(Function(L) L.Ordem_Movimento_Prod_Serv)
        Modelo.Entity(Of View_Movimento_Prod_Serv)().HasMany(Function(I) I.NView_Movimento_Prod_Serv_Serie).WithRequired().HasForeignKey(Function(S) S.Ordem_Movimento_Prod_Serv)
        ' A price table released to an employee: a row per table (Ordem, the table's) and employee.
        Modelo.Entity(Of View_Funcionarios_Tab_Bloqueadas_Tabelas_Preco)().HasKey(Function(T) New With {T.Ordem, T.Ordem_Funcionario})
    End Sub

End Class
