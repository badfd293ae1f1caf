Imports System.Data.Entity.Core.Metadata.Edm
Imports System.Data.Entity.Infrastructure
Imports S9_Classe_Dados
Imports Xunit

Public Class S9DbContext_Testes

    <Fact>
    Public Sub Modelo_Tem_Uma_Tabela_Por_Entidade_Com_A_Chave_Ordem()
        Versao_Fixa.Registrar()
        Using Contexto As New S9DbContext("Data Source=sem_servidor;Initial Catalog=teste")
            Dim Objetos = DirectCast(Contexto, IObjectContextAdapter).ObjectContext
            Dim Tabelas = Objetos.MetadataWorkspace.GetItems(Of EntityContainer)(DataSpace.CSpace).Single().BaseEntitySets.OfType(Of EntitySet)().ToList()

            Assert.Equal(S9DbContext.Tipos_Entidades().Select(Function(T) T.Name).OrderBy(Function(N) N), Tabelas.Select(Function(T) T.ElementType.Name).OrderBy(Function(N) N))
            Assert.All(Tabelas, Sub(T) Assert.Equal({"Ordem"}, T.ElementType.KeyMembers.Select(Function(K) K.Name)))

            ' A movement's search row is written under the movement's own key, which the searches open it by.
            Dim Script = Objetos.CreateDatabaseScript()
            Assert.Matches("(?i)create table \[dbo\]\.\[Movimento\] \(\s*\[Ordem\] \[int\] not null identity", Script)
            Assert.Matches("(?i)create table \[dbo\]\.\[View_Movimento_Pesquisa\] \(\s*\[Ordem\] \[int\] not null,", Script)
        End Using
    End Sub

    <Fact>
    Public Sub Conectar_Sem_Conexao_Configurada_Recusa()
        Assert.Throws(Of ArgumentException)(Function() S9DbContext.Conectar("", ""))
    End Sub

End Class
