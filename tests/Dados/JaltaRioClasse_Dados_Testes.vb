Imports System.Data.Entity
Imports System.Data.Entity.Infrastructure
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Classe_Dados.Excecoes
Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class JaltaRioClasse_Dados_Testes

    Public Class Linha_Teste
        Inherits BindableBase

        Private _Ordem As Integer
        Public Property Ordem As Integer
            Get
                Return _Ordem
            End Get
            Set(value As Integer)
                SetProperty(_Ordem, value)
            End Set
        End Property

        Private _Nome As String
        Public Property Nome As String
            Get
                Return _Nome
            End Get
            Set(value As String)
                SetProperty(_Nome, value)
            End Set
        End Property
    End Class

    Public Class Contexto_Teste
        Inherits DbContext

        Shared Sub New()
            Versao_Fixa.Registrar()
            Database.SetInitializer(Of Contexto_Teste)(Nothing)
        End Sub

        Public Sub New(Conexao As String)
            MyBase.New(New SqlClient.SqlConnection(Conexao), True)
        End Sub

        Protected Overrides Sub OnModelCreating(Modelo As DbModelBuilder)
            Modelo.Entity(Of Linha_Teste)().HasKey(Function(L) L.Ordem)
        End Sub
    End Class

    Private Shared Function Dados_Teste() As JaltaRioClasse_Dados(Of Linha_Teste, Contexto_Teste)
        Return New JaltaRioClasse_Dados(Of Linha_Teste, Contexto_Teste)(Sem_Servidor.Conexao, "")
    End Function

    <Fact>
    Public Sub Executa_Pesquisa_Le_Por_Paginas_E_Sabe_A_Ultima()
        Dim Dados = Dados_Teste()
        Dim Fonte = Enumerable.Range(1, 5).Select(Function(I) New Linha_Teste With {.Ordem = I}).ToList()
        Dim Totais As New List(Of Integer)
        AddHandler Dados.Pesquisa_Concluida, Sub(s, e) Totais.Add(e.Total_Registros)
        Dados.Qtde_Por_Pagina = 2

        Dados.Executa_Pesquisa(Fonte.AsQueryable(), 1)
        Assert.Equal({1, 2}, Dados.Lista.Cast(Of Linha_Teste).Select(Function(L) L.Ordem))
        Assert.False(Dados.Ultima_Pagina)

        Dados.Proxima_Pagina()
        Dados.Proxima_Pagina()
        Assert.Equal(3, Dados.Pagina_Atual)
        Assert.True(Dados.Ultima_Pagina)
        Assert.Equal({5}, Dados.Lista.Cast(Of Linha_Teste).Select(Function(L) L.Ordem))

        Dados.Proxima_Pagina(Acrescentar:=True)
        Dados.Pagina_Anterior()
        Assert.Equal(2, Dados.Pagina_Atual)
        Assert.Equal({2, 2, 1, 2}, Totais)

        Dados.Executa_Pesquisa(Nothing, 3, Acrescentar:=True, Sem_Evento:=True)
        Assert.Equal({3, 4, 5}, Dados.Lista.Cast(Of Linha_Teste).Select(Function(L) L.Ordem))
    End Sub

    <Fact>
    Public Sub Erro_Da_Pesquisa_Vai_No_Evento_E_So_E_Lancado_Se_Ninguem_Tratar()
        Dim Dados = Dados_Teste()
        Dim Falha = Enumerable.Range(1, 1).Select(Function(I) New Linha_Teste With {.Ordem = 10 \ (I - 1)}).AsQueryable()
        Dim Tratar As Boolean = False
        Dim Recebido As Exception = Nothing
        AddHandler Dados.Pesquisa_Concluida, Sub(s, e)
                                                 Recebido = e.Exception
                                                 e.Handled = Tratar
                                             End Sub

        Assert.Throws(Of DivideByZeroException)(Sub() Dados.Executa_Pesquisa(Falha, 1))
        Assert.IsType(Of DivideByZeroException)(Recebido)

        Tratar = True
        Dados.Executa_Pesquisa(Falha, 1)
    End Sub

    <Fact>
    Public Sub Nova_Linha_E_Cancelar_Acompanham_A_Situacao_Da_Linha()
        Dim Dados = Dados_Teste()
        Assert.Equal(Situacao_Linha.Sem_Linha, Dados.Situacao_Linha)

        Dados.Nova_Linha()
        Dim Nova = Dados.Linha
        Assert.True(Dados.Linha_Nova)
        Assert.Equal(Situacao_Linha.Cadastrada_Incluida, Dados.Situacao_Linha)
        Assert.Equal(EntityState.Added, Dados.Contexto_Linha.Entry(Nova).State)

        Dados.Cancela_Alteracoes()
        Assert.Null(Dados.Linha)
        Assert.False(Dados.Linha_Nova)
        Assert.Equal(Situacao_Linha.Sem_Linha, Dados.Situacao_Linha)
        Assert.Equal(EntityState.Detached, Dados.Contexto_Linha.Entry(Nova).State)

        ' A row never written is deleted without reaching the database.
        Dados.Nova_Linha()
        Dados.Apagar_Linha()
        Assert.Null(Dados.Linha)
        Assert.Equal(Situacao_Linha.Sem_Linha, Dados.Situacao_Linha)
    End Sub

    <Fact>
    Public Sub Lista_Editavel_Leva_Ao_Contexto_As_Linhas_Incluidas_E_Retiradas()
        Dim Dados = Dados_Teste()
        Dados.Inicia_Lista_Editavel()
        Dim Linha As New Linha_Teste With {.Ordem = 1}

        Dados.Lista.Add(Linha)
        Assert.Equal(EntityState.Added, Dados.Contexto_Lista.Entry(Linha).State)
        Assert.True(Dados.Lista_Tem_Registros)

        Dados.Lista.Remove(Linha)
        Assert.Equal(EntityState.Detached, Dados.Contexto_Lista.Entry(Linha).State)
    End Sub

    <Fact>
    Public Sub Pesquisa_Repetida_Depois_De_Gravar_Mostra_O_Que_Foi_Gravado()
        Dim Gravado As New Centro_Custo With {.Ordem = 1, .Codigo = "1", .Nome = "Vista"}
        Dim Nomes As New List(Of String)
        Consultas_Traduzidas_Testes.Servidor(Sub()
                                                  Dim Centros As New Classe_Centro_Custo
                                                  Centros.Pesquisar("")
                                                  Nomes.Add(Centros.Lista.Cast(Of Centro_Custo)().Single().Nome)
                                                  Assert.True(Centros.Acha1(1, True))
                                                  Centros.Linha.Nome = "Prazo"
                                                  Centros.Gravar_Linha()
                                                  Gravado.Nome = "Prazo"
                                                  Centros.Pesquisar("")
                                                  Nomes.Add(Centros.Lista.Cast(Of Centro_Custo)().Single().Nome)
                                              End Sub, New Dictionary(Of String, IEnumerable) From {{"Centro_Custo", {Gravado}}})
        Assert.Equal({"Vista", "Prazo"}, Nomes)
    End Sub

    <Fact>
    Public Sub Pesquisa_Repetida_Mantem_A_Linha_Editada_Na_Lista_E_Nao_Gravada()
        Dim Nome As String = Nothing
        Consultas_Traduzidas_Testes.Servidor(Sub()
                                                  Dim Tabelas As New Classe_Tabelas_Preco
                                                  Tabelas.Pesquisar("")
                                                  Tabelas.Lista.Cast(Of Tabelas_Preco)().Single().Nome = "Lista A editada"
                                                  Tabelas.Pesquisar("")
                                                  Nome = Tabelas.Lista.Cast(Of Tabelas_Preco)().Single().Nome
                                              End Sub, New Dictionary(Of String, IEnumerable) From {{"Tabelas_Preco", {New Tabelas_Preco With {.Ordem = 1, .Nome = "Lista A"}}}})
        Assert.Equal("Lista A editada", Nome)
    End Sub

    <Fact>
    Public Sub Falha_Sem_Erro_Do_Servidor_Vira_Falha_Insercao_Com_A_Causa()
        Dim Causa As New DbUpdateException("falhou", New InvalidOperationException("detalhe"))

        Dim Traduzida = JaltaRioClasse_Dados.Traduz_Falha(Causa, True)

        Assert.IsType(Of Falha_Insercao)(Traduzida)
        Assert.Same(Causa, Traduzida.InnerException)
        Assert.Contains("detalhe", Traduzida.Message)
    End Sub

    <Fact>
    Public Sub Codigo_Livre_Digitado_Sobre_Linha_Gravada_Vira_Nova_Linha_E_A_Gravada_Fica_Como_Esta()
        Dim Linhas As New Dictionary(Of String, IEnumerable) From {{"Centro_Custo", {New Centro_Custo With {.Ordem = 78, .Codigo = "78", .Nome = "Vendas"}}}}
        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(Sub()
                                                                Dim Centros As New Classe_Centro_Custo
                                                                Assert.True(Centros.Acha1(78, False))
                                                                Centros.Linha.Codigo = "999"
                                                                Linhas.Clear() ' no centre has 999
                                                                Assert.False(Centros.Acha1(999, False))
                                                                Centros.Linha.Nome = "Novo Centro"
                                                                Centros.Gravar_Linha()
                                                            End Sub, Linhas)
        Assert.Equal({"999", "Novo Centro"}, {"Codigo", "Nome"}.Select(Function(C) Servidor.Inserida("Centro_Custo")(C)))
        Assert.DoesNotContain(Servidor.Comandos, Function(C) C.StartsWith("UPDATE"))
    End Sub

End Class
