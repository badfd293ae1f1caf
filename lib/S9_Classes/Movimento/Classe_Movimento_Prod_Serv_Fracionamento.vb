Imports System.Collections.ObjectModel
Imports System.Threading.Tasks
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao

''' <summary>
''' The fractioning of a product in the current branch: a quantity (Qtd) of the product (Ordem_Produto) leaves
''' the stock in an exit movement and the product it is fractioned into (Produto_Fracionado_Selecionado, one of the
''' product's fractionings, table Prod_Serv_Fracionamento) enters it, Qtd times its Quantidade, in an entry movement,
''' both made out to the branch's own customer. Fracionar checks the choices and starts the work; Concluido is raised
''' when it is done. A product with no fractioning raises Produto_Sem_Fracionamento (also the reason a fractioning
''' failed).
''' </summary>
Public Class Classe_Movimento_Prod_Serv_Fracionamento
    Inherits JaltaRio_Classe_Dados.BindableBase

    Public Event Concluido()
    Public Event Produto_Sem_Fracionamento(Mensagem As String)

    Private _Ordem_Produto As Integer
    Private _Codigo_Produto As String = ""
    Private _Nome_Produto As String = ""
    Private _Qtd As Decimal?
    Private _Produto_Fracionado_Selecionado As Produto_Fracionado
    Private _Controlador_Configuracoes As Classe_Movimento_Prod_Serv_Fracionamento_Configuracoes

    Public ReadOnly Property Lista_Produtos_Fracionados As New ObservableCollection(Of Produto_Fracionado)

    Public ReadOnly Property Controlador_Configuracoes As Classe_Movimento_Prod_Serv_Fracionamento_Configuracoes
        Get
            If _Controlador_Configuracoes Is Nothing Then _Controlador_Configuracoes = New Classe_Movimento_Prod_Serv_Fracionamento_Configuracoes
            Return _Controlador_Configuracoes
        End Get
    End Property

    ''' <summary>The product to fraction; setting it lists its fractionings (none: Produto_Sem_Fracionamento).</summary>
    Public Property Ordem_Produto As Integer
        Get
            Return _Ordem_Produto
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Produto, value)
            Carregar_Fracionados()
        End Set
    End Property

    Public Property Codigo_Produto As String
        Get
            Return _Codigo_Produto
        End Get
        Set(value As String)
            SetProperty(_Codigo_Produto, If(value, ""))
        End Set
    End Property

    Public Property Nome_Produto As String
        Get
            Return _Nome_Produto
        End Get
        Set(value As String)
            SetProperty(_Nome_Produto, If(value, ""))
        End Set
    End Property

    ''' <summary>How many units of the product are fractioned (Nothing: the screen's box left empty).</summary>
    Public Property Qtd As Decimal?
        Get
            Return _Qtd
        End Get
        Set(value As Decimal?)
            SetProperty(_Qtd, value)
        End Set
    End Property

    Public Property Produto_Fracionado_Selecionado As Produto_Fracionado
        Get
            Return _Produto_Fracionado_Selecionado
        End Get
        Set(value As Produto_Fracionado)
            SetProperty(_Produto_Fracionado_Selecionado, value)
        End Set
    End Property

    ''' <summary>Reads the product of code Codigo (active, not a service) as the product to fraction.</summary>
    Public Sub Consulta_Produto(Codigo As String)
        Dim Texto = If(Codigo, "").Trim()
        Dim Produto As Prod_Serv
        Using Contexto = S9DbContext.Conectar(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
            Produto = Contexto.Set(Of Prod_Serv)().AsNoTracking().FirstOrDefault(Function(P) P.Codigo = Texto)
        End Using
        If Produto Is Nothing Then
            RaiseEvent Produto_Sem_Fracionamento("Produto " & Texto & " não localizado.")
            Exit Sub
        End If
        If Produto.Inativo Then
            RaiseEvent Produto_Sem_Fracionamento("O produto " & Produto.Codigo & " - " & Produto.Nome & " está inativo.")
            Exit Sub
        End If
        Codigo_Produto = Produto.Codigo
        Nome_Produto = Produto.Nome
        Ordem_Produto = Produto.Ordem
    End Sub

    Private Sub Carregar_Fracionados()
        Lista_Produtos_Fracionados.Clear()
        Produto_Fracionado_Selecionado = Nothing
        If _Ordem_Produto = 0 Then Exit Sub
        Dim Ordem = _Ordem_Produto
        Using Contexto = S9DbContext.Conectar(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
            Dim Fracionamentos = Contexto.Set(Of View_Prod_Serv_Fracionamento)().AsNoTracking().Where(Function(F) F.Ordem_Prod_Serv = Ordem).OrderBy(Function(F) F.Ordem).ToList()
            For Each F In Fracionamentos
                Lista_Produtos_Fracionados.Add(New Produto_Fracionado With {.Ordem = F.Ordem_Prod_Serv_Fracionado, .Codigo = F.Codigo_Prod_Serv_Fracionado,
                                                                            .Nome = F.Nome_Prod_Serv_Fracionado, .Quantidade = F.Quantidade})
            Next
        End Using
        If Lista_Produtos_Fracionados.Count = 0 Then
            RaiseEvent Produto_Sem_Fracionamento("O produto " & _Codigo_Produto & " não possui produtos fracionados cadastrados.")
        Else
            Produto_Fracionado_Selecionado = Lista_Produtos_Fracionados(0)
        End If
    End Sub

    ''' <summary>
    ''' Checks the product, the product it is fractioned into and the quantity, then starts the fractioning and returns
    ''' True; Concluido follows when the movements are written.
    ''' </summary>
    Public Function Fracionar() As Task(Of Boolean)
        If Ordem_Produto = 0 Then Throw New Campo_Obrigatorio_Branco("Produto")
        If Produto_Fracionado_Selecionado Is Nothing Then Throw New Campo_Obrigatorio_Branco("Produto Fracionado")
        If Qtd.GetValueOrDefault() <= 0 Then Throw New Campo_Obrigatorio_Branco("Quantidade")
        If Produto_Fracionado_Selecionado.Quantidade <= 0 Then Throw New Campo_Incorreto("Produto Fracionado", "O fracionamento do produto " & Produto_Fracionado_Selecionado.Codigo & " não informa a quantidade.")
        Dim Filial = Ambiente.Filial_Atual.Instancia
        If Filial.Ordem_Cli_For = 0 Then Throw New Exception("Esta filial não está habilitada a efetuar fracionamento de produtos. Crie um cliente para esta filial.")

        Dim Origem = Ordem_Produto, Destino = Produto_Fracionado_Selecionado, Quantidade = Qtd.Value
        Dim Operacao_Saida = Controlador_Configuracoes.OPERACAO_SAIDA_PADRAO, Operacao_Entrada = Controlador_Configuracoes.OPERACAO_ENTRADA_PADRAO
        Task.Run(Sub()
                     Try
                         Gravar_Movimentos(Filial.Ordem, Filial.Ordem_Cli_For, Origem, Destino, Quantidade, Operacao_Saida, Operacao_Entrada)
                     Catch ex As Exception
                         RaiseEvent Produto_Sem_Fracionamento("Não foi possível fracionar o produto: " & ex.Message)
                         Exit Sub
                     End Try
                     RaiseEvent Concluido()
                 End Sub)
        Return Task.FromResult(True)
    End Function

    ''' <summary>The quantity of the product it is fractioned into that Quantidade units of the product give.</summary>
    Public Shared Function Quantidade_Fracionada(Quantidade As Decimal, Fracionado As Produto_Fracionado) As Decimal
        Return Quantidade * Fracionado.Quantidade
    End Function

    ''' <summary>The exit and the entry are made with the operations of the fractioning's settings (none: no operation).</summary>
    Private Sub Gravar_Movimentos(Ordem_Filial As Integer, Ordem_Cli_For As Integer, Origem As Integer, Destino As Produto_Fracionado, Quantidade As Decimal, Operacao_Saida As Integer, Operacao_Entrada As Integer)
        Using Contexto = S9DbContext.Conectar(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
            Dim Produtos = Contexto.Set(Of Prod_Serv)().AsNoTracking().Where(Function(P) P.Ordem = Origem OrElse P.Ordem = Destino.Ordem).ToList()
            Dim Produto = Produtos.First(Function(P) P.Ordem = Origem)
            Dim Fracionado = Produtos.First(Function(P) P.Ordem = Destino.Ordem)
            Dim Observacao = "Fracionamento de " & Quantidade & " " & Produto.Codigo & " - " & Produto.Nome & " em " & Fracionado.Codigo & " - " & Fracionado.Nome
            Lancar(Contexto, Ordem_Filial, Ordem_Cli_For, Tipos_Operacao.Saida, Operacao_Saida, Observacao, Produto, Quantidade)
            Lancar(Contexto, Ordem_Filial, Ordem_Cli_For, Tipos_Operacao.Entrada, Operacao_Entrada, Observacao, Fracionado, Quantidade_Fracionada(Quantidade, Destino))
        End Using
    End Sub

    ''' <summary>
    ''' One movement of the fractioning, with the branch's next number (Proxima_Sequencia), effected in stock, with its item;
    ''' the operation chosen (Ordem_Operacao) gives its kind, and its search row keeps the number and the operation as every
    ''' movement's does.
    ''' </summary>
    Private Shared Sub Lancar(Contexto As S9DbContext, Ordem_Filial As Integer, Ordem_Cli_For As Integer, Operacao As Tipos_Operacao, Ordem_Operacao As Integer, Observacao As String, Produto As Prod_Serv, Quantidade As Decimal)
        Dim Dados_Operacao = Contexto.Set(Of Operacoes)().AsNoTracking().Where(Function(O) O.Ordem = Ordem_Operacao).Select(Function(O) New With {O.Ordem, O.Tipo}).FirstOrDefault()
        Dim Movimento As New Movimento With {.Ordem_Filial = Ordem_Filial, .Ordem_Cli_For = Ordem_Cli_For, .Data = Date.Today, .Efetivado_Estoque = True,
                                             .Sequencia = Classe_Movimento.Proxima_Sequencia(Contexto.Set(Of Movimento)(), Ordem_Filial),
                                             .Entrada_Saida = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Operacao)), .Observacao = Observacao,
                                             .Tipo_Operacao = Dados_Operacao?.Tipo}
        Contexto.Set(Of Movimento)().Add(Movimento)
        Contexto.SaveChanges()
        Dim Pesquisa = View_Movimento_Pesquisa.Do_Movimento(Movimento)
        Pesquisa.Ordem_Operacao = If(Dados_Operacao Is Nothing, 0, Dados_Operacao.Ordem)
        Contexto.Set(Of View_Movimento_Pesquisa)().Add(Pesquisa)
        Contexto.Set(Of View_Movimento_Prod_Serv)().Add(New View_Movimento_Prod_Serv With {
            .Ordem_Movimento = Movimento.Ordem, .Ordem_Prod_Serv = Produto.Ordem, .Codigo = Produto.Codigo, .Nome = Produto.Nome, .Tipo = Produto.Tipo,
            .Quantidade = Quantidade, .Estoque_Efetivado = Quantidade})
        Contexto.SaveChanges()
    End Sub

End Class
