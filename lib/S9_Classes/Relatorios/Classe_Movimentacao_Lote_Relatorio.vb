Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Relatorios
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' Report of the movements of one lot of a product (both required): each movement not deleted whose stock was effected
''' with the lot, by date, with its customer or supplier, the quantity it brought in (entries) or took out (exits)
''' and the lot's balance after it. Analitico lists the movements, Sintetico adds them up per kind.
''' Pesquisar_Vendas reads them and raises Pesquisa_Concluida; Abrir_Relatorios prints them.
''' </summary>
Public Class Classe_Movimentacao_Lote_Relatorio
    Inherits BindableBase

    Public Event Pesquisa_Concluida As Pesquisa_ConcluidaEventHandler

    Private Shared ReadOnly Property Conexao As String
        Get
            Return Ambiente.Banco_Dados.Conexao_Shop9
        End Get
    End Property

    Public ReadOnly Property Detalhe_Prod_Serv As New Detalhes_Sub_Tabela(Of Prod_Serv)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Prod_Serv_Lote As New Detalhes_Sub_Tabela(Of Prod_Serv_Lote)(Conexao, "Lote", "Lote", "Ordem")

    Public ReadOnly Property Lista_Tipos As Tipo_Relatorios_Contas() = {Tipo_Relatorios_Contas.Analitico, Tipo_Relatorios_Contas.Sintetico}
    Public Property Tipo_Relatorio As Tipo_Relatorios_Contas = Tipo_Relatorios_Contas.Analitico

    ''' <summary>The movements read by the last search, the oldest first.</summary>
    Public Property Lista As New List(Of Linha_Movimentacao_Lote)

    ''' <summary>A lot typed is looked up among the lots of the product chosen (two products may hold lots of one name), again when the product changes.</summary>
    Public Sub New()
        AddHandler Detalhe_Prod_Serv.Valor_SalvarChanged, Sub()
                                                              Dim Produto = Chave_Filtro(Detalhe_Prod_Serv)
                                                              Detalhe_Prod_Serv_Lote.Filtro = Function(L) L.Ordem_Prod_Serv.Value = Produto
                                                              Dim Lote = Detalhe_Prod_Serv_Lote.Valor_Chave
                                                              Detalhe_Prod_Serv_Lote.Valor_Chave = Nothing
                                                              Detalhe_Prod_Serv_Lote.Valor_Chave = Lote
                                                          End Sub
    End Sub


    ''' <summary>The movements in date order, each with the lot's balance after it (entries add, exits take away).</summary>
    Public Shared Function Com_Saldo(Movimentos As IEnumerable(Of Linha_Movimentacao_Lote)) As List(Of Linha_Movimentacao_Lote)
        Dim Saldo As Decimal = 0
        Dim Ordenados = Movimentos.OrderBy(Function(M) M.Data).ThenBy(Function(M) M.Sequencia).ToList()
        For Each Movimento In Ordenados
            Saldo += If(Movimento.Tipo = "Entrada", Movimento.Quantidade, -Movimento.Quantidade)
            Movimento.Saldo = Saldo
        Next
        Return Ordenados
    End Function

    ''' <summary>Product and lot required; reads the lot's movements (Lista) and raises Pesquisa_Concluida.</summary>
    Public Sub Pesquisar_Vendas()
        If Chave_Filtro(Detalhe_Prod_Serv) = 0 Then Throw New Campo_Obrigatorio_Branco("Produto", "O campo 'Produto' deve ser preenchido.")
        If Chave_Filtro(Detalhe_Prod_Serv_Lote) = 0 Then Throw New Campo_Obrigatorio_Branco("Lote", "O campo 'Lote' deve ser preenchido.")
        Dim Produto = Chave_Filtro(Detalhe_Prod_Serv), Lote = Chave_Filtro(Detalhe_Prod_Serv_Lote)
        Dim Entrada = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Operacao.Entrada))
        Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
            Dim Lidos = (From L In Contexto.Set(Of View_Movimento_Prod_Serv_Lote)().AsNoTracking()
                         Join M In Contexto.Set(Of Movimento)() On L.Ordem_Movimento Equals M.Ordem
                         Group Join C In Contexto.Set(Of Cli_For)() On M.Ordem_Cli_For Equals C.Ordem Into Pessoas = Group
                         From C In Pessoas.DefaultIfEmpty()
                         Where L.Ordem_Prod_Serv = Produto AndAlso L.Ordem_Prod_Serv_Lote = Lote AndAlso L.Estoque_Efetivado <> 0 AndAlso
                               Not M.Apagado
                         Select New With {M.Data, M.Sequencia, M.Entrada_Saida, .Nome = If(C Is Nothing, "", C.Nome), L.Quantidade_Itens}).ToList()
            Lista = Com_Saldo(Lidos.Select(Function(L) New Linha_Movimentacao_Lote With {.Data = L.Data, .Sequencia = L.Sequencia, .Cli_For = L.Nome,
                                                                                          .Tipo = If(L.Entrada_Saida = Entrada, "Entrada", "Saída"),
                                                                                          .Quantidade = L.Quantidade_Itens}))
        End Using
        RaiseEvent Pesquisa_Concluida(Me, New Pesquisa_ConcluidaEventArgs(Lista.Count, Lista, Nothing))
    End Sub

    ''' <summary>Prints the lot's movements with its balance, or their sum per kind.</summary>
    Public Sub Abrir_Relatorios()
        Dim Sintetico = Tipo_Relatorio = Tipo_Relatorios_Contas.Sintetico
        Dim Layout As New Modelo_Relatorio("Movimentação do Lote " & Convert.ToString(Detalhe_Prod_Serv_Lote.Valor_Chave))
        Dim Linhas As IEnumerable = Lista
        If Sintetico Then
            Linhas = (From L In Lista Group L By L.Tipo Into Do_Tipo = Group
                      Select New With {.Tipo = Tipo, .Movimentos = Do_Tipo.Count(), .Quantidade = Do_Tipo.Sum(Function(X) X.Quantidade)}).ToList()
            Layout.Coluna("Tipo", "Tipo").Coluna("Movimentos", "Movimentos", "N0").Coluna("Quantidade", "Quantidade", "N3")
        Else
            Layout.Coluna("Data", "Data", "dd/MM/yyyy").Coluna("Tipo", "Tipo").Coluna("Sequencia", "Movimento").Coluna("Cli_For", "Cliente/Fornecedor").
                Coluna("Quantidade", "Quantidade", "N3").Coluna("Saldo", "Saldo", "N3")
        End If
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Layout.Filtro("Produto", Detalhe_Prod_Serv.Valor_Detalhe)
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        Relatorio.Abrir(Linhas, Layout)
    End Sub

End Class
