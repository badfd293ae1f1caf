Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' Report of the stock of the serial products: the serial numbers in stock (their rows whose stock was
''' effected: entries less exits, one unit each) of the product and branch chosen (all when none), under their
''' product. Efetuar_Validacoes checks the filters; Emitir reads and prints them.
''' </summary>
Public Class Classe_Estoque_Serie_Relatorio
    Inherits BindableBase

    Private Shared ReadOnly Property Conexao As String
        Get
            Return Ambiente.Banco_Dados.Conexao_Shop9
        End Get
    End Property

    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Produto As New Detalhes_Sub_Tabela(Of Prod_Serv)(Conexao, "Codigo", "Nome", "Ordem")

    ''' <summary>The serial numbers in stock read by the last search, by product and number.</summary>
    Public Property Lista As New List(Of Linha_Estoque_Serie)


    ''' <summary>The error of the first filter typed that names no row (branch, product); Nothing when all are right.</summary>
    Public Function Efetuar_Validacoes() As Campo_Incorreto
        If Not String.IsNullOrWhiteSpace(Convert.ToString(Detalhe_Filial.Valor_Chave)) AndAlso Chave_Filtro(Detalhe_Filial) = 0 Then
            Return New Campo_Incorreto("Filial", "O código informado em 'Filial' não existe.")
        End If
        If Not String.IsNullOrWhiteSpace(Convert.ToString(Detalhe_Produto.Valor_Chave)) AndAlso Chave_Filtro(Detalhe_Produto) = 0 Then
            Return New Campo_Incorreto("Produto", "O código informado em 'Produto' não existe.")
        End If
        Return Nothing
    End Function

    ''' <summary>The serial numbers whose effected entries outnumber their effected exits, by key, from the movements given (serial, is entry).</summary>
    Public Shared Function Em_Estoque(Movimentos As IEnumerable(Of Tuple(Of Integer, Boolean))) As List(Of Integer)
        Return (From M In Movimentos Group M By Serie = M.Item1 Into Da_Serie = Group
                Where Da_Serie.Sum(Function(X) If(X.Item2, 1, -1)) > 0 Select Serie).ToList()
    End Function

    ''' <summary>Reads the serial numbers in stock of the filters (Lista).</summary>
    Private Sub Pesquisar_Estoque_Serie()
        Dim Filial = Chave_Filtro(Detalhe_Filial), Produto = Chave_Filtro(Detalhe_Produto)
        Dim Entrada = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Operacao.Entrada))
        Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
            Dim Movimentos = (From S In Contexto.Set(Of View_Movimento_Prod_Serv_Serie)().AsNoTracking()
                              Join I In Contexto.Set(Of View_Movimento_Prod_Serv)() On S.Ordem_Movimento_Prod_Serv Equals I.Ordem
                              Join M In Contexto.Set(Of Movimento)() On I.Ordem_Movimento Equals M.Ordem
                              Where S.Estoque_Efetivado <> 0 AndAlso Not I.Linha_Excluida AndAlso (Filial = 0 OrElse M.Ordem_Filial = Filial) AndAlso
                                    (Produto = 0 OrElse S.Ordem_Prod_Serv = Produto)
                              Select S.Ordem_Prod_Serv_Serie, S.Ordem_Prod_Serv, S.Serie, Entra = (M.Entrada_Saida = Entrada)).ToList()
            Dim Em_Estoque_Agora = New HashSet(Of Integer)(Em_Estoque(Movimentos.Select(Function(M) Tuple.Create(M.Ordem_Prod_Serv_Serie, M.Entra))))
            Dim Series = Movimentos.Where(Function(M) Em_Estoque_Agora.Contains(M.Ordem_Prod_Serv_Serie)).
                GroupBy(Function(M) M.Ordem_Prod_Serv_Serie).Select(Function(G) G.First()).ToList()
            Dim Ordens = Series.Select(Function(S) S.Ordem_Prod_Serv).Distinct().ToList()
            Dim Produtos = Contexto.Set(Of Prod_Serv)().AsNoTracking().Where(Function(P) Ordens.Contains(P.Ordem)).
                ToDictionary(Function(P) P.Ordem, Function(P) P.Codigo & " - " & P.Nome)
            Lista = Series.Select(Function(S) New Linha_Estoque_Serie With {.Produto = If(Produtos.ContainsKey(S.Ordem_Prod_Serv), Produtos(S.Ordem_Prod_Serv), ""),
                                                                             .Serie = S.Serie}).
                           OrderBy(Function(L) L.Produto).ThenBy(Function(L) L.Serie).ToList()
        End Using
    End Sub

    ''' <summary>Reads the serial numbers in stock away from the screen's thread, then prints them under their product.</summary>
    Public Async Function Emitir() As Task
        Await Task.Run(Sub() Pesquisar_Estoque_Serie())
        Dim Layout As New Modelo_Relatorio("Estoque de Produtos com Série") With {.Campo_Grupo = "Produto", .Titulo_Grupo = "Produto: "}
        Layout.Coluna("Serie", "Série")
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Layout.Filtro("Filial", Detalhe_Filial.Valor_Detalhe)
        Layout.Filtro("Produto", Detalhe_Produto.Valor_Detalhe)
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        Relatorio.Abrir(Lista, Layout)
    End Function

End Class
