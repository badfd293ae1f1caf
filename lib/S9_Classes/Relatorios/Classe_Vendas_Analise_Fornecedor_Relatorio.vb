Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' Report of the analysis of the suppliers: the products of the supplier chosen (of every supplier when none, each
''' product under each of its suppliers) sold in the period, in the branch chosen (all when none), services only when
''' Mostrar_Servicos: per product the quantity sold, what it sold for, its cost (the product's cost price in the
''' branch, or its average cost with Medio_Momento_Venda, Corporate editions only; no table keeps the cost an item had
''' when it was sold), the profit, the margin on the sales and the product's price in the price table chosen
''' (Ordem_Tabela, required). Pesquisar reads them and raises Pesquisa_Concluida; Abrir_Relatorio prints them.
''' </summary>
Public Class Classe_Vendas_Analise_Fornecedor_Relatorio
    Inherits Classe_Relatorio_Periodo

    Public Event Pesquisa_Concluida As Pesquisa_ConcluidaEventHandler

    Private Shared ReadOnly Property Conexao As String
        Get
            Return Ambiente.Banco_Dados.Conexao_Shop9
        End Get
    End Property

    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Fornecedor As New Detalhes_Sub_Tabela(Of Cli_For)(Conexao, "Codigo", "Nome", "Ordem")

    Private _Controlador_Tabelas As List(Of Tabelas_Preco)
    ''' <summary>The price tables to choose from, by name (read on first use).</summary>
    Public ReadOnly Property Controlador_Tabelas As List(Of Tabelas_Preco)
        Get
            If _Controlador_Tabelas Is Nothing Then
                Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
                    _Controlador_Tabelas = Contexto.Set(Of Tabelas_Preco)().AsNoTracking().OrderBy(Function(T) T.Nome).ToList()
                End Using
                ' With no price table (a new database) a blank one is offered, so the report prints without one.
                If _Controlador_Tabelas.Count = 0 Then _Controlador_Tabelas.Add(New Tabelas_Preco With {.Ordem = 0, .Nome = ""})
            End If
            Return _Controlador_Tabelas
        End Get
    End Property

    Private _Ordem_Tabela As Integer
    ''' <summary>The price table whose prices the report shows.</summary>
    Public Property Ordem_Tabela As Integer
        Get
            Return _Ordem_Tabela
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Tabela, value)
        End Set
    End Property

    Private _Custo_Momento_Venda As Boolean = True
    ''' <summary>The cost is the product's cost price.</summary>
    Public Property Custo_Momento_Venda As Boolean
        Get
            Return _Custo_Momento_Venda
        End Get
        Set(value As Boolean)
            SetProperty(_Custo_Momento_Venda, value)
            If value Then Medio_Momento_Venda = False
        End Set
    End Property

    Private _Medio_Momento_Venda As Boolean
    ''' <summary>The cost is the product's average cost (Corporate editions).</summary>
    Public Property Medio_Momento_Venda As Boolean
        Get
            Return _Medio_Momento_Venda
        End Get
        Set(value As Boolean)
            SetProperty(_Medio_Momento_Venda, value)
            If value Then Custo_Momento_Venda = False
        End Set
    End Property

    Private _Mostrar_Servicos As Boolean
    ''' <summary>Services are listed too.</summary>
    Public Property Mostrar_Servicos As Boolean
        Get
            Return _Mostrar_Servicos
        End Get
        Set(value As Boolean)
            SetProperty(_Mostrar_Servicos, value)
        End Set
    End Property

    ''' <summary>The products read by the last search, by supplier and product.</summary>
    Public Property Lista As New List(Of Linha_Analise_Fornecedor)


    ''' <summary>The dates and the price table (where there is one to choose) are required; the average cost only in Corporate editions.</summary>
    Public Sub Validar()
        Validar_Periodo()
        If Ordem_Tabela = 0 AndAlso Controlador_Tabelas.Any(Function(T) T.Ordem <> 0) Then Throw New Campo_Obrigatorio_Branco("Tabela", "O campo 'Tabela' deve ser preenchido.")
        If Medio_Momento_Venda AndAlso Not Ambiente.Seguranca.Habilita_Corporate Then Throw New Campo_Corporate("Preço Custo Médio", Ambiente.Sistema.Mensagem_Padrao_Para_Corporate)
    End Sub

    ''' <summary>
    ''' The sales of each supplier's product added up (supplier, product, quantity, value sold, unit cost, table price):
    ''' the cost is the quantity at the unit cost, the profit what was sold less the cost, the margin the profit's share
    ''' of the sales (in %, two decimals); by supplier and product.
    ''' </summary>
    Public Shared Function Somar(Vendas As IEnumerable(Of Linha_Analise_Fornecedor)) As List(Of Linha_Analise_Fornecedor)
        Return (From V In Vendas
                Group V By V.Fornecedor, V.Produto Into Do_Produto = Group
                Let Venda = Do_Produto.Sum(Function(X) X.Venda), Quantidade = Do_Produto.Sum(Function(X) X.Quantidade),
                    Custo = Do_Produto.Sum(Function(X) X.Quantidade * X.Custo_Unitario)
                Select New Linha_Analise_Fornecedor With {.Fornecedor = Fornecedor, .Produto = Produto, .Quantidade = Quantidade, .Venda = Venda,
                                                          .Custo_Unitario = Do_Produto.First().Custo_Unitario, .Custo = Custo, .Lucro = Venda - Custo,
                                                          .Margem = If(Venda = 0, 0, Math.Round((Venda - Custo) * 100 / Venda, 2)),
                                                          .Preco_Tabela = Do_Produto.First().Preco_Tabela}).
               OrderBy(Function(L) L.Fornecedor).ThenBy(Function(L) L.Produto).ToList()
    End Function

    ''' <summary>Validates the filters, reads and adds up the sales of the suppliers' products (Lista); Pesquisa_Concluida follows.</summary>
    Public Sub Pesquisar()
        Validar()
        Dim Erro As Exception = Nothing
        Try
            Dim Saida = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Operacao.Saida))
            Dim Inicio = Data_Inicial.Value.Date, Fim = Data_Final.Value.Date.AddDays(1)
            Dim Filial = Chave_Filtro(Detalhe_Filial), Fornecedor = Chave_Filtro(Detalhe_Fornecedor), Tabela = Ordem_Tabela
            Dim Medio = Medio_Momento_Venda, Servicos = Mostrar_Servicos
            Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
                Dim Custos = Contexto.Set(Of Prod_Serv_Filial)()
                Dim Precos = Contexto.Set(Of Prod_Serv_Precos)().Where(Function(T) T.Ordem_Tabela_Preco = Tabela)
                Dim Lidas = (From I In Contexto.Set(Of View_Movimento_Prod_Serv)().AsNoTracking()
                             Join M In Sem_Orcamentos(Contexto.Set(Of Movimento)()) On I.Ordem_Movimento Equals M.Ordem
                             Join P In Contexto.Set(Of Prod_Serv)() On I.Ordem_Prod_Serv Equals CType(P.Ordem, Integer?)
                             Join PF In Contexto.Set(Of Prod_Serv_Fornecedores)() On PF.Ordem_Prod_Serv Equals P.Ordem
                             Join F In Contexto.Set(Of Cli_For)() On PF.Ordem_Cli_For Equals F.Ordem
                             Where M.Entrada_Saida = Saida AndAlso Not M.Apagado AndAlso Not I.Linha_Excluida AndAlso
                                   (Filial = 0 OrElse M.Ordem_Filial = Filial) AndAlso M.Data >= Inicio AndAlso M.Data < Fim AndAlso
                                   (Fornecedor = 0 OrElse PF.Ordem_Cli_For = Fornecedor) AndAlso (Servicos OrElse P.Tipo <> "V")
                             Select Codigo_Fornecedor = F.Codigo, Nome_Fornecedor = F.Nome, P.Codigo, P.Nome, I.Quantidade, I.Preco_Total_Com_Desconto,
                                    Custo = Custos.Where(Function(C) C.Ordem_Prod_Serv = P.Ordem AndAlso C.Ordem_Filial = M.Ordem_Filial).
                                                   Select(Function(C) CType(If(Medio, C.Preco_Custo_Medio, C.Preco_Custo), Decimal?)).FirstOrDefault(),
                                    Preco = Precos.Where(Function(T) T.Ordem_Prod_Serv = P.Ordem).Select(Function(T) CType(T.Preco, Decimal?)).FirstOrDefault()).ToList()
                Lista = Somar(Lidas.Select(Function(L) New Linha_Analise_Fornecedor With {
                                               .Fornecedor = L.Codigo_Fornecedor & " - " & L.Nome_Fornecedor, .Produto = L.Codigo & " - " & L.Nome,
                                               .Quantidade = L.Quantidade, .Venda = L.Preco_Total_Com_Desconto, .Custo_Unitario = If(L.Custo, 0D), .Preco_Tabela = If(L.Preco, 0D)}))
            End Using
        Catch ex As Exception
            Erro = ex
        End Try
        Dim Args As New Pesquisa_ConcluidaEventArgs(Lista.Count, Lista, Erro)
        RaiseEvent Pesquisa_Concluida(Me, Args)
        If Erro IsNot Nothing AndAlso Not Args.Handled Then Throw Erro
    End Sub

    ''' <summary>Prints the products read under each supplier, with the totals.</summary>
    Public Sub Abrir_Relatorio()
        Dim Layout As New Modelo_Relatorio("Análise de Fornecedores") With {.Campo_Grupo = "Fornecedor", .Titulo_Grupo = "Fornecedor: "}
        Layout.Coluna("Produto", "Produto").Coluna("Quantidade", "Quantidade", "N3", True).Coluna("Venda", "Vendas", "N2", True).
            Coluna("Custo", "Custo", "N2", True).Coluna("Lucro", "Lucro", "N2", True).Coluna("Margem", "Margem %", "N2").Coluna("Preco_Tabela", "Preço Tabela", "N2")
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Layout.Cabecalho.Add(New Campo_Relatorio("Período") With {.Text = Data_Inicial.Value.ToString("dd/MM/yyyy") & " a " & Data_Final.Value.ToString("dd/MM/yyyy")})
        Layout.Cabecalho.Add(New Campo_Relatorio("Custo") With {.Text = If(Medio_Momento_Venda, "Custo médio atual", "Preço de custo atual")})
        Layout.Filtro("Filial", Detalhe_Filial.Valor_Detalhe)
        Layout.Filtro("Fornecedor", Detalhe_Fornecedor.Valor_Detalhe)
        Layout.Filtro("Tabela", Controlador_Tabelas.Where(Function(T) T.Ordem = Ordem_Tabela).Select(Function(T) T.Nome).FirstOrDefault())
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        Relatorio.Abrir(Lista, Layout)
    End Sub

End Class
