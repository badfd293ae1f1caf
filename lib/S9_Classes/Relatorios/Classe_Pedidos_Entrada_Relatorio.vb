Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' The purchase orders report: the items of the purchase orders (entries of an operation of the purchase order kind) of
''' a period, in the branch, of the supplier and of the product chosen (all when none), those still open (neither received
''' nor cancelled), those received or all of them (Tipo); analytic, the items under each order, or synthetic, one line per
''' order (Modelo_Relatorio). With Trocar (a Corporate option) the code printed is the one the product keeps for its
''' supplier (Detalhe_Trocar: Cod_Fornec1 to 6).
''' </summary>
Public Class Classe_Pedidos_Entrada_Relatorio
    Inherits BindableBase

    Public Event Pesquisa_Concluida As Pesquisa_ConcluidaEventHandler

    Private Shared ReadOnly Property Conexao As String
        Get
            Return Ambiente.Banco_Dados.Conexao_Shop9
        End Get
    End Property

    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Fornecedor As New Detalhes_Sub_Tabela(Of Cli_For)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Prod_Serv As New Detalhes_Sub_Tabela(Of Prod_Serv)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Data_Inicio As New Detalhes_Lista_Estatica
    Public ReadOnly Property Detalhe_Data_Fim As New Detalhes_Lista_Estatica
    Public ReadOnly Property Detalhe_Trocar As New Detalhes_Lista_Estatica(Enumerable.Range(1, 6).Select(Function(N) "Código do Fornecedor " & N).ToArray())
    Public ReadOnly Property Detalhe_Tipo As New Detalhes_Lista_Estatica("Pendentes", "Recebidos", "Todos")
    Public ReadOnly Property Lista_Estatica_Modelo_Relatorio As New List(Of Item_Lista_Estatica) From {New Item_Lista_Estatica(1, "Analítico"), New Item_Lista_Estatica(2, "Sintético")}

    Private _Trocar As Boolean
    ''' <summary>The supplier's code chosen in Detalhe_Trocar is printed instead of the product's code.</summary>
    Public Property Trocar As Boolean
        Get
            Return _Trocar
        End Get
        Set(value As Boolean)
            SetProperty(_Trocar, value)
        End Set
    End Property

    Private _Modelo_Relatorio As Integer = 1
    ''' <summary>1: analytic (the items under each order); 2: synthetic (one line per order).</summary>
    Public Property Modelo_Relatorio As Integer
        Get
            Return _Modelo_Relatorio
        End Get
        Set(value As Integer)
            SetProperty(_Modelo_Relatorio, value)
        End Set
    End Property

    ''' <summary>The orders listed, as chosen in Detalhe_Tipo (the open ones when none).</summary>
    Public ReadOnly Property Tipo As Tipo_Pedidos_Entrada_Relatorio
        Get
            Dim Valor = Chave_Filtro(Detalhe_Tipo)
            Return If(Valor = 0, Tipo_Pedidos_Entrada_Relatorio.Pendentes, CType(Valor, Tipo_Pedidos_Entrada_Relatorio))
        End Get
    End Property

    ''' <summary>The lines read by the last search.</summary>
    Public Property Lista As New List(Of Linha_Pedido_Entrada)

    Public Sub New()
        Detalhe_Tipo.Valor_Salvar = CInt(Tipo_Pedidos_Entrada_Relatorio.Pendentes)
    End Sub


    ''' <summary>
    ''' The items of the kind of orders asked (open: neither received nor cancelled; received; all), by order and line;
    ''' Sintetico: one line per order with its sums.
    ''' </summary>
    Public Shared Function Pedidos(Itens As IEnumerable(Of Linha_Pedido_Entrada), Tipo As Tipo_Pedidos_Entrada_Relatorio, Sintetico As Boolean) As List(Of Linha_Pedido_Entrada)
        Dim Listados = Itens.Where(Function(I) Tipo = Tipo_Pedidos_Entrada_Relatorio.Todos OrElse
                                               (Tipo = Tipo_Pedidos_Entrada_Relatorio.Pendentes AndAlso Not I.Recebido AndAlso Not I.Cancelado) OrElse
                                               (Tipo = Tipo_Pedidos_Entrada_Relatorio.Recebidos AndAlso I.Recebido AndAlso Not I.Cancelado)).ToList()
        If Not Sintetico Then Return Listados
        Return Listados.GroupBy(Function(I) I.Sequencia).
            Select(Function(G) New Linha_Pedido_Entrada With {.Sequencia = G.Key, .Pedido = G.First().Pedido, .Fornecedor = G.First().Fornecedor,
                                                              .Recebido = G.First().Recebido, .Cancelado = G.First().Cancelado,
                                                              .Quantidade = G.Sum(Function(I) I.Quantidade), .Saldo = G.Sum(Function(I) I.Saldo),
                                                              .Total = G.Sum(Function(I) I.Total)}).ToList()
    End Function

    Private Shared Function Data(Detalhe As Detalhes_Sub_Tabela, Nome_Campo As String) As Date
        Dim Texto = Convert.ToString(Detalhe.Valor_Salvar)
        If Not IsDate(Texto) Then Throw New Campo_Obrigatorio_Branco(Nome_Campo, "O campo '" & Nome_Campo & "' deve ser preenchido.")
        Return CDate(Texto).Date
    End Function

    ''' <summary>
    ''' Checks the fields and reads the items of the purchase orders of the period (Lista); Pesquisa_Concluida follows
    ''' (with the error, if any).
    ''' </summary>
    Public Sub Pesquisar_Pedidos()
        If Chave_Filtro(Detalhe_Filial) <> 0 AndAlso Detalhe_Filial.Linha_Detalhe Is Nothing Then Throw New Campo_Incorreto("Filial Acesso", "Filial não encontrada.")
        Dim Inicio = Data(Detalhe_Data_Inicio, "Data Inicial")
        Dim Fim = Data(Detalhe_Data_Fim, "Data Final").AddDays(1)
        If Trocar AndAlso Not Ambiente.Seguranca.Habilita_Corporate Then Throw New Campo_Corporate("Trocar Codigo", Ambiente.Sistema.Mensagem_Padrao_Para_Corporate)

        Dim Erro As Exception = Nothing
        Try
            Dim Filial = Chave_Filtro(Detalhe_Filial), Fornecedor = Chave_Filtro(Detalhe_Fornecedor), Produto = Chave_Filtro(Detalhe_Prod_Serv)
            Dim Numero = If(Trocar, Chave_Filtro(Detalhe_Trocar), 0)
            Dim Entrada = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Operacao.Entrada))
            Dim Tipos_Pedido = {Enumerador.Operacao_Entrada.Pedido_de_Compra, Enumerador.Operacao_Entrada.Pedido_Compra}.Select(Function(T) CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(T))).ToList()
            Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
                Dim Lidos = (From M In Contexto.Set(Of Movimento)().AsNoTracking()
                             Join V In Contexto.Set(Of View_Movimento_Pesquisa)() On V.Ordem_Movimento Equals M.Ordem
                             Join O In Contexto.Set(Of Operacoes)() On V.Ordem_Operacao Equals O.Ordem
                             Join I In Contexto.Set(Of View_Movimento_Prod_Serv)() On I.Ordem_Movimento Equals M.Ordem
                             Join P In Contexto.Set(Of Prod_Serv)() On I.Ordem_Prod_Serv Equals CType(P.Ordem, Integer?)
                             Join F In Contexto.Set(Of Cli_For)() On M.Ordem_Cli_For Equals F.Ordem
                             Where M.Entrada_Saida = Entrada AndAlso Tipos_Pedido.Contains(O.Tipo) AndAlso Not M.Apagado AndAlso
                                   Not I.Linha_Excluida AndAlso M.Data >= Inicio AndAlso M.Data < Fim AndAlso (Filial = 0 OrElse M.Ordem_Filial = Filial) AndAlso
                                   (Fornecedor = 0 OrElse M.Ordem_Cli_For = Fornecedor) AndAlso (Produto = 0 OrElse P.Ordem = Produto)
                             Order By M.Sequencia, I.Numero_Linha
                             Select M.Sequencia, M.Data, Fornecedor_Nome = F.Nome, I.Codigo, I.Nome, I.Quantidade, I.Saldo, I.Preco_Unitario,
                                    V.Desefetivado,
                                    P.Cod_Fornec1, P.Cod_Fornec2, P.Cod_Fornec3, P.Cod_Fornec4, P.Cod_Fornec5, P.Cod_Fornec6).ToList()
                Dim Itens = Lidos.Select(Function(L) New Linha_Pedido_Entrada With {
                                             .Sequencia = L.Sequencia,
                                             .Pedido = L.Sequencia & If(L.Data.HasValue, " de " & L.Data.Value.ToString("dd/MM/yyyy"), ""),
                                             .Fornecedor = L.Fornecedor_Nome,
                                             .Codigo = Classe_Pedido_Fornecedor_Relatorio.Codigo_Impresso(L.Codigo, {L.Cod_Fornec1, L.Cod_Fornec2, L.Cod_Fornec3, L.Cod_Fornec4, L.Cod_Fornec5, L.Cod_Fornec6}, Numero),
                                             .Produto = L.Nome, .Quantidade = L.Quantidade, .Saldo = If(L.Desefetivado, 0D, L.Quantidade), .Custo_Unitario = L.Preco_Unitario,
                                             .Total = L.Quantidade * L.Preco_Unitario, .Recebido = L.Desefetivado})
                Lista = Pedidos(Itens, Tipo, Modelo_Relatorio = 2)
            End Using
        Catch ex As Exception
            Erro = ex
        End Try
        Dim Args As New Pesquisa_ConcluidaEventArgs(Lista.Count, Lista, Erro)
        RaiseEvent Pesquisa_Concluida(Me, Args)
        If Erro IsNot Nothing AndAlso Not Args.Handled Then Throw Erro
    End Sub

    ''' <summary>Prints the lines read: the items under each order (analytic) or one line per order (synthetic).</summary>
    Public Sub Abrir_Relatorio()
        Dim Layout As New Modelo_Relatorio("Pedidos de Compra")
        If Modelo_Relatorio = 2 Then
            Layout.Coluna("Pedido", "Pedido").Coluna("Fornecedor", "Fornecedor")
        Else
            Layout.Campo_Grupo = "Pedido+Fornecedor"
            Layout.Titulo_Grupo = "Pedido: "
            Layout.Coluna("Codigo", "Código").Coluna("Produto", "Produto")
        End If
        Layout.Coluna("Quantidade", "Quantidade", "N3", True).Coluna("Saldo", "A Receber", "N3", True)
        If Modelo_Relatorio <> 2 Then Layout.Coluna("Custo_Unitario", "Custo Unitário", "N2")
        Layout.Coluna("Total", "Total", "N2", True)
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Layout.Filtro("Período", Convert.ToString(Detalhe_Data_Inicio.Valor_Salvar) & " a " & Convert.ToString(Detalhe_Data_Fim.Valor_Salvar))
        Layout.Filtro("Pedidos", Detalhe_Tipo.Valor_Detalhe)
        Layout.Filtro("Filial", Detalhe_Filial.Valor_Detalhe)
        Layout.Filtro("Fornecedor", Detalhe_Fornecedor.Valor_Detalhe)
        Layout.Filtro("Produto", Detalhe_Prod_Serv.Valor_Detalhe)
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        Relatorio.Abrir(Lista, Layout)
    End Sub

End Class
