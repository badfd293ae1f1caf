Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Relatorios
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' Report of the movements of a product (kardex) in a branch and period (all required), of a size, colour or edition
''' when chosen: each movement not deleted whose stock was effected with the product, by date, with its operation,
''' customer or supplier, the quantity it brought in (entries) or took out (exits), the unit price and the stock after
''' it (the stock before the period carried forward). A customer or an operation chosen limits the movements shown,
''' not the stock. Detalhado lists them with the stock, Lista without it, Reajuste only those whose unit price changed
''' from the movement of the same kind before it. Pesquisar_Movimentacos reads them and raises Pesquisa_Concluida;
''' Abrir_Relatorio prints them.
''' </summary>
Public Class Classe_Movimentacao_Produtos_Relatorio
    Inherits BindableBase

    Public Event Pesquisa_Concluida As Pesquisa_ConcluidaEventHandler

    Private Shared ReadOnly Property Conexao As String
        Get
            Return Ambiente.Banco_Dados.Conexao_Shop9
        End Get
    End Property

    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Produto As New Detalhes_Sub_Tabela(Of Prod_Serv)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Tamanho As New Detalhes_Sub_Tabela(Of Tamanhos)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Cor As New Detalhes_Sub_Tabela(Of Cores)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Edicao As New Detalhes_Sub_Tabela(Of View_Prod_Serv_Edicao)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Cliente As New Detalhes_Sub_Tabela(Of Cli_For)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Operacao As New Detalhes_Sub_Tabela(Of Operacoes)(Conexao, "Codigo", "Nome", "Ordem")

    Private _Dt_Inicio As Date? = New Date(Date.Today.Year, Date.Today.Month, 1)
    Public Property Dt_Inicio As Date?
        Get
            Return _Dt_Inicio
        End Get
        Set(value As Date?)
            SetProperty(_Dt_Inicio, value)
        End Set
    End Property

    Private _Dt_Final As Date? = Date.Today
    Public Property Dt_Final As Date?
        Get
            Return _Dt_Final
        End Get
        Set(value As Date?)
            SetProperty(_Dt_Final, value)
        End Set
    End Property

    Public ReadOnly Property Itens_Tipo_Rel As Tipo_Relatorio_Movimentacao_Produto() = {Tipo_Relatorio_Movimentacao_Produto.Reajuste, Tipo_Relatorio_Movimentacao_Produto.Lista, Tipo_Relatorio_Movimentacao_Produto.Detalhado}

    Private _Tipo_Relatorio As Tipo_Relatorio_Movimentacao_Produto? = Tipo_Relatorio_Movimentacao_Produto.Detalhado
    Public Property Tipo_Relatorio As Tipo_Relatorio_Movimentacao_Produto?
        Get
            Return _Tipo_Relatorio
        End Get
        Set(value As Tipo_Relatorio_Movimentacao_Produto?)
            SetProperty(_Tipo_Relatorio, value)
        End Set
    End Property

    Private _Opcao_Trocar_Ref_Interna As Boolean
    ''' <summary>The option of the screen's internal reference box (which the screen keeps disabled).</summary>
    Public Property Opcao_Trocar_Ref_Interna As Boolean
        Get
            Return _Opcao_Trocar_Ref_Interna
        End Get
        Set(value As Boolean)
            SetProperty(_Opcao_Trocar_Ref_Interna, value)
        End Set
    End Property

    ''' <summary>The movements read by the last search, the oldest first.</summary>
    Public Property Lista As New List(Of Linha_Movimentacao_Produto)
    ''' <summary>The product's stock before the period (the movements before Dt_Inicio).</summary>
    Public Property Saldo_Anterior As Decimal


    ''' <summary>Branch, product, dates (the final one not before the first) and the layout are required.</summary>
    Public Sub Validar()
        If Chave_Filtro(Detalhe_Filial) = 0 Then Throw New Campo_Obrigatorio_Branco("Filial", "O campo 'Filial' deve ser preenchido.")
        If Chave_Filtro(Detalhe_Produto) = 0 Then Throw New Campo_Obrigatorio_Branco("Produto", "O campo 'Produto' deve ser preenchido.")
        If Not Dt_Inicio.HasValue Then Throw New Campo_Obrigatorio_Branco("Data Inicial", "O campo 'Data Inicial' deve ser preenchido.")
        If Not Dt_Final.HasValue Then Throw New Campo_Obrigatorio_Branco("Data Final", "O campo 'Data Final' deve ser preenchido.")
        If Dt_Final.Value.Date < Dt_Inicio.Value.Date Then Throw New Campo_Obrigatorio_Branco("Data Final", "A data final não pode ser anterior à data inicial.")
        If Not Tipo_Relatorio.HasValue Then Throw New Campo_Obrigatorio_Branco("Lote_Serie", "O tipo do relatório deve ser escolhido.")
    End Sub

    ''' <summary>
    ''' The movements in date order, each with the stock after it starting from Saldo_Inicial (entries add, exits take
    ''' away) and the unit price of the movement of the same kind before it.
    ''' </summary>
    Public Shared Function Com_Saldo(Movimentos As IEnumerable(Of Linha_Movimentacao_Produto), Saldo_Inicial As Decimal) As List(Of Linha_Movimentacao_Produto)
        Dim Saldo = Saldo_Inicial
        Dim Ultimo_Preco As New Dictionary(Of String, Decimal)
        Dim Ordenados = Movimentos.OrderBy(Function(M) M.Data).ThenBy(Function(M) M.Sequencia).ToList()
        For Each Movimento In Ordenados
            Saldo += Movimento.Entrada - Movimento.Saida
            Movimento.Saldo = Saldo
            If Ultimo_Preco.ContainsKey(Movimento.Tipo) Then
                Movimento.Preco_Anterior = Ultimo_Preco(Movimento.Tipo)
                Movimento.Variacao_Percentual = If(Movimento.Preco_Anterior = 0, 0, Math.Round((Movimento.Preco_Unitario - Movimento.Preco_Anterior) * 100 / Movimento.Preco_Anterior, 2))
            Else
                Movimento.Preco_Anterior = Movimento.Preco_Unitario
            End If
            Ultimo_Preco(Movimento.Tipo) = Movimento.Preco_Unitario
        Next
        Return Ordenados
    End Function

    ''' <summary>Validates the filters, reads the product's movements (Lista) and raises Pesquisa_Concluida.</summary>
    Public Sub Pesquisar_Movimentacos()
        Validar()
        Dim Erro As Exception = Nothing
        Try
            Ler_Movimentos()
        Catch ex As Exception
            Erro = ex
        End Try
        Dim Args As New Pesquisa_ConcluidaEventArgs(Lista.Count, Lista, Erro)
        RaiseEvent Pesquisa_Concluida(Me, Args)
        If Erro IsNot Nothing AndAlso Not Args.Handled Then Throw Erro
    End Sub

    Private Sub Ler_Movimentos()
        Dim Filial = Chave_Filtro(Detalhe_Filial), Produto = Chave_Filtro(Detalhe_Produto)
        Dim Tamanho = Chave_Filtro(Detalhe_Tamanho), Cor = Chave_Filtro(Detalhe_Cor), Edicao = Chave_Filtro(Detalhe_Edicao)
        Dim Cliente = Chave_Filtro(Detalhe_Cliente), Operacao = Chave_Filtro(Detalhe_Operacao)
        Dim Inicio = Dt_Inicio.Value.Date, Fim = Dt_Final.Value.Date.AddDays(1)
        Dim Entrada = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Operacao.Entrada))
        Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
            Dim Itens = Contexto.Set(Of View_Movimento_Prod_Serv)().AsNoTracking()
            Dim Movimentos = Contexto.Set(Of Movimento)().AsNoTracking().Where(Function(M) Not M.Apagado)
            Dim Do_Produto = From I In Itens
                             Join M In Movimentos On I.Ordem_Movimento Equals M.Ordem
                             Where I.Ordem_Prod_Serv = Produto AndAlso I.Estoque_Efetivado <> 0 AndAlso Not I.Linha_Excluida AndAlso M.Ordem_Filial = Filial AndAlso
                                   (Tamanho = 0 OrElse I.Ordem_Tamanho = Tamanho) AndAlso (Cor = 0 OrElse I.Ordem_Cor = Cor) AndAlso (Edicao = 0 OrElse I.Ordem_Edicao = Edicao)
                             Select I, M

            Saldo_Anterior = If((From D In Do_Produto Where D.M.Data < Inicio
                                 Select CType(If(D.M.Entrada_Saida = Entrada, D.I.Quantidade, -D.I.Quantidade), Decimal?)).Sum(), 0D)

            Dim Lidos = (From D In Do_Produto
                         Group Join C In Contexto.Set(Of Cli_For)() On D.M.Ordem_Cli_For Equals C.Ordem Into Pessoas = Group
                         From C In Pessoas.DefaultIfEmpty()
                         Group Join P In Contexto.Set(Of View_Movimento_Pesquisa)() On D.M.Ordem Equals P.Ordem_Movimento Into Pesquisas = Group
                         From P In Pesquisas.DefaultIfEmpty()
                         Group Join O In Contexto.Set(Of Operacoes)() On P.Ordem_Operacao Equals O.Ordem Into Ops = Group
                         From O In Ops.DefaultIfEmpty()
                         Where D.M.Data >= Inicio AndAlso D.M.Data < Fim
                         Select New With {D.M.Data, D.M.Sequencia, D.M.Entrada_Saida, D.M.Ordem_Cli_For, .Nome = If(C Is Nothing, "", C.Nome),
                                          .Ordem_Operacao = If(O Is Nothing, 0, O.Ordem), .Operacao = If(O Is Nothing, "", O.Nome),
                                          D.I.Quantidade, D.I.Preco_Unitario, D.I.Preco_Total_Com_Desconto}).ToList()

            Dim Todos = Com_Saldo(Lidos.Select(Function(L) New Linha_Movimentacao_Produto With {
                                      .Data = L.Data, .Sequencia = L.Sequencia, .Cli_For = L.Nome, .Ordem_Cli_For = L.Ordem_Cli_For,
                                      .Operacao = L.Operacao, .Ordem_Operacao = L.Ordem_Operacao,
                                      .Tipo = If(L.Entrada_Saida = Entrada, "Entrada", "Saída"),
                                      .Entrada = If(L.Entrada_Saida = Entrada, L.Quantidade, 0D), .Saida = If(L.Entrada_Saida = Entrada, 0D, L.Quantidade),
                                      .Quantidade = L.Quantidade, .Preco_Unitario = L.Preco_Unitario, .Preco_Total = L.Preco_Total_Com_Desconto}), Saldo_Anterior)
            Lista = Escolher(Todos, Cliente, Operacao, Tipo_Relatorio.Value)
        End Using
    End Sub

    ''' <summary>The movements of the customer and operation chosen (0: any); with Reajuste, only those whose unit price changed.</summary>
    Public Shared Function Escolher(Movimentos As IEnumerable(Of Linha_Movimentacao_Produto), Cliente As Integer, Operacao As Integer, Tipo As Tipo_Relatorio_Movimentacao_Produto) As List(Of Linha_Movimentacao_Produto)
        Return Movimentos.Where(Function(M) (Cliente = 0 OrElse M.Ordem_Cli_For = Cliente) AndAlso (Operacao = 0 OrElse M.Ordem_Operacao = Operacao) AndAlso
                                            (Tipo <> Tipo_Relatorio_Movimentacao_Produto.Reajuste OrElse M.Preco_Unitario <> M.Preco_Anterior)).ToList()
    End Function

    ''' <summary>Prints the movements read in the layout chosen.</summary>
    Public Sub Abrir_Relatorio()
        Dim Layout As New Modelo_Relatorio("Movimentação de Produtos")
        Select Case Tipo_Relatorio.GetValueOrDefault(Tipo_Relatorio_Movimentacao_Produto.Detalhado)
            Case Tipo_Relatorio_Movimentacao_Produto.Reajuste
                Layout.Titulo.Text = "Movimentação de Produtos - Reajustes de Preço"
                Layout.Coluna("Data", "Data", "dd/MM/yyyy").Coluna("Sequencia", "Movimento").Coluna("Tipo", "Tipo").Coluna("Operacao", "Operação").
                    Coluna("Cli_For", "Cliente/Fornecedor").Coluna("Preco_Anterior", "Preço Anterior", "N2").Coluna("Preco_Unitario", "Preço", "N2").
                    Coluna("Variacao_Percentual", "Variação %", "N2")
            Case Tipo_Relatorio_Movimentacao_Produto.Lista
                Layout.Coluna("Data", "Data", "dd/MM/yyyy").Coluna("Sequencia", "Movimento").Coluna("Tipo", "Tipo").Coluna("Operacao", "Operação").
                    Coluna("Cli_For", "Cliente/Fornecedor").Coluna("Quantidade", "Quantidade", "N3").Coluna("Preco_Unitario", "Preço Unitário", "N2").
                    Coluna("Preco_Total", "Total", "N2", True)
            Case Else
                Layout.Coluna("Data", "Data", "dd/MM/yyyy").Coluna("Sequencia", "Movimento").Coluna("Operacao", "Operação").Coluna("Cli_For", "Cliente/Fornecedor").
                    Coluna("Entrada", "Entrada", "N3", True).Coluna("Saida", "Saída", "N3", True).Coluna("Saldo", "Saldo", "N3").Coluna("Preco_Unitario", "Preço Unitário", "N2")
                Layout.Cabecalho.Add(New Campo_Relatorio("Saldo Anterior") With {.Text = Saldo_Anterior.ToString("N3")})
        End Select
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Layout.Cabecalho.Add(New Campo_Relatorio("Período") With {.Text = Dt_Inicio.Value.ToString("dd/MM/yyyy") & " a " & Dt_Final.Value.ToString("dd/MM/yyyy")})
        Layout.Filtro("Filial", Detalhe_Filial.Valor_Detalhe)
        Layout.Filtro("Produto", Detalhe_Produto.Detalhe)
        Layout.Filtro("Tamanho", Detalhe_Tamanho.Valor_Chave)
        Layout.Filtro("Cor", Detalhe_Cor.Valor_Chave)
        Layout.Filtro("Edição", Detalhe_Edicao.Valor_Chave)
        Layout.Filtro("Cliente", Detalhe_Cliente.Valor_Detalhe)
        Layout.Filtro("Operação", Detalhe_Operacao.Valor_Detalhe)
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        Relatorio.Abrir(Lista, Layout)
    End Sub

End Class
