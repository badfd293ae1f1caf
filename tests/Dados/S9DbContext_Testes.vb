Imports System.Data.Entity.Core.Metadata.Edm
Imports System.Data.Entity.Infrastructure
Imports System.Text.RegularExpressions
Imports S9_Classe_Dados
Imports Xunit

Public Class S9DbContext_Testes

    <Fact>
    Public Sub Modelo_Tem_Uma_Tabela_Por_Entidade_Com_A_Chave_Ordem()
        Versao_Fixa.Registrar()
        Using Contexto As New S9DbContext(Sem_Servidor.Conexao)
            Dim Objetos = DirectCast(Contexto, IObjectContextAdapter).ObjectContext
            Dim Tabelas = Objetos.MetadataWorkspace.GetItems(Of EntityContainer)(DataSpace.CSpace).Single().BaseEntitySets.OfType(Of EntitySet)().ToList()

            Assert.Equal(S9DbContext.Tipos_Entidades().Select(Function(T) T.Name).OrderBy(Function(N) N), Tabelas.Select(Function(T) T.ElementType.Name).OrderBy(Function(N) N))
            Assert.All(Tabelas.Where(Function(T) T.Name <> "View_Funcionarios_Tab_Bloqueadas_Tabelas_Preco"), Sub(T) Assert.Equal({"Ordem"}, T.ElementType.KeyMembers.Select(Function(K) K.Name)))
        End Using
    End Sub

    <Fact>
    Public Sub Esquema_Criado_Tem_O_Gatilho_Dos_Produtos_E_A_Tabela_Liberada_A_Cada_Funcionario()
        Dim Script = Sem_Servidor.Esquema

        ' The product register deletes with DISABLE / ENABLE TRIGGER tg_Prod_Serv_Invalido ON Prod_Serv.
        Assert.Contains("create table [dbo].[Prod_Serv] (", Script)
        Assert.Contains(S9DbContext.Gatilhos, Function(G) G.StartsWith("CREATE TRIGGER tg_Prod_Serv_Invalido ON Prod_Serv INSTEAD OF DELETE "))
        ' A movement's search row is written under the movement's own key, which the searches open it by.
        Assert.Matches("(?i)create table \[dbo\]\.\[Movimento\] \(\s*\[Ordem\] \[int\] not null identity", Script)
        Assert.Matches("(?i)create table \[dbo\]\.\[View_Movimento_Pesquisa\] \(\s*\[Ordem\] \[int\] not null,", Script)
        ' Releasing a price table to every employee writes the table's Ordem once per employee.
        Assert.Matches("create table \[dbo\]\.\[View_Funcionarios_Tab_Bloqueadas_Tabelas_Preco\] \(\s+\[Ordem\] \[int\] not null,[^;]*primary key \(\[Ordem\], \[Ordem_Funcionario\]\)", Script)
    End Sub

    <Fact>
    Public Sub Visoes_Criadas_Tem_As_Colunas_Da_Entidade_Tiradas_Das_Tabelas_Do_Esquema()
        Dim Tabelas = Regex.Matches(Sem_Servidor.Esquema, "create table \[dbo\]\.\[(\w+)\] \(([^;]*)\);").Cast(Of Match)().
            ToDictionary(Function(T) T.Groups(1).Value, Function(T) Regex.Matches(T.Groups(2).Value, "\[(\w+)\] \[").Cast(Of Match)().Select(Function(C) C.Groups(1).Value).ToList())
        Dim Nomes = S9DbContext.Visoes.Select(Function(V) V.Split(" "c)(2)).ToList()

        ' The readers of the accounts, bank entries, employee operations, lots, serial numbers ... read these.
        Assert.Contains("View_Financeiro_Contas_Busca", Nomes)
        Assert.Contains("View_Prod_Serv_Lotes", Nomes)
        For Each Visao In S9DbContext.Visoes
            Dim Selecao = Regex.Match(Visao, "^CREATE VIEW \w+ AS SELECT (.*?) FROM ").Groups(1).Value
            Dim Colunas = Regex.Split(Selecao, ", (?![^(]*\))").Select(Function(C) Regex.Match(C, "\w+$").Value)
            Assert.Equal(Tabelas(Visao.Split(" "c)(2)).OrderBy(Function(C) C), Colunas.OrderBy(Function(C) C))
            ' Each alias stands for a table of the schema (no other view), each column named is one of its table.
            Dim Apelidos = Regex.Matches(Visao, "(?:FROM|JOIN) (\w+) (\w+)").Cast(Of Match)().ToDictionary(Function(A) A.Groups(2).Value, Function(A) A.Groups(1).Value)
            Assert.DoesNotContain(Apelidos.Values, Function(T) Nomes.Contains(T))
            For Each Coluna As Match In Regex.Matches(Visao, "\b(\w+)\.(\w+)")
                Assert.Contains(Coluna.Groups(2).Value, Tabelas(Apelidos(Coluna.Groups(1).Value)))
            Next
        Next
    End Sub

    <Fact>
    Public Sub Quantidades_Guardam_Tres_Casas_E_Precos_Unitarios_Quatro()
        Dim Script = Sem_Servidor.Esquema

        ' A composition of 0.125 and an item of 1.375 kg at 3.4567 the unit keep what was typed.
        Assert.Matches("create table \[dbo\]\.\[Prod_Serv_Composicao\] \([^;]*\[Quantidade\] \[decimal\]\(18, 3\)", Script)
        Assert.Matches("create table \[dbo\]\.\[View_Movimento_Prod_Serv\] \([^;]*\[Preco_Unitario\] \[decimal\]\(18, 4\)[^;]*\[Quantidade\] \[decimal\]\(18, 3\)", Script)
        Assert.Matches("create table \[dbo\]\.\[View_Movimento_Prod_Serv\] \([^;]*\[Preco_Total\] \[decimal\]\(18, 2\)", Script)
        ' A count's difference of -0.125 keeps its third place.
        Assert.Matches("create table \[dbo\]\.\[Contagem_Estoque_Itens\] \([^;]*\[Diferenca\] \[decimal\]\(18, 3\)", Script)
    End Sub

    <Fact>
    Public Sub Conectar_Sem_Conexao_Configurada_Recusa()
        Assert.Throws(Of ArgumentException)(Function() S9DbContext.Conectar("", ""))
    End Sub

End Class
