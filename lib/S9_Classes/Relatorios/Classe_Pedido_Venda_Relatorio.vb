Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

''' <summary>
''' Report of the sales orders (exits of an operation of the kind Pedido_Venda) of a period, of the branch and
''' customer chosen (all when none), of one order number (Pedido; 0: all) and situation: open (goods neither delivered
''' nor the order undone), delivered (undone by its last delivery) or cancelled (undone). Layout: item by item under each order,
''' with what is still to deliver of each (Saldo), or one line per order. Pesquisar_Pedido_Venda reads them and raises
''' Pesquisa_Concluida; Abrir_Relatorios prints them.
''' </summary>
Public Class Classe_Pedido_Venda_Relatorio
    Inherits Classe_Relatorio_Periodo

    Public Enum Layouts
        Analitico
        Sintetico
    End Enum

    Public Enum Situacoes
        Todos
        Abertos
        Entregues
        Cancelados
    End Enum

    Public Enum Ordens
        Data
        Pedido
        Cliente
    End Enum

    Public Event Pesquisa_Concluida As Pesquisa_ConcluidaEventHandler

    Private Shared ReadOnly Property Conexao As String
        Get
            Return Ambiente.Banco_Dados.Conexao_Shop9
        End Get
    End Property

    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Cliente As New Detalhes_Sub_Tabela(Of Cli_For)(Conexao, "Codigo", "Nome", "Ordem")

    ''' <summary>The number (Sequencia) of the one order to list; 0: all of them.</summary>
    Public Property Pedido As Decimal

    Public ReadOnly Property Lista_Situacoes As Situacoes() = {Situacoes.Todos, Situacoes.Abertos, Situacoes.Entregues, Situacoes.Cancelados}
    Public Property Situacao As Situacoes = Situacoes.Abertos

    Public ReadOnly Property Lista_Layouts As Layouts() = {Layouts.Analitico, Layouts.Sintetico}
    Public Property Layout As Layouts = Layouts.Analitico

    Public ReadOnly Property Lista_Ordens As Ordens() = {Ordens.Data, Ordens.Pedido, Ordens.Cliente}
    Public Property Ordem As Ordens = Ordens.Data

    ''' <summary>The items of the orders read by the last search.</summary>
    Public Property Lista As New List(Of Linha_Pedido_Venda_Relatorio)

    ''' <summary>The situation of an order: undone (cancelled), delivered or open.</summary>
    Public Shared Function Situacao_Pedido(Entregue As Boolean, Desefetivado As Boolean) As Situacoes
        If Desefetivado Then Return Situacoes.Cancelados
        If Entregue Then Return Situacoes.Entregues
        Return Situacoes.Abertos
    End Function

    ''' <summary>One line per order: its items' quantities, balances and values summed.</summary>
    Public Shared Function Por_Pedido(Itens As IEnumerable(Of Linha_Pedido_Venda_Relatorio)) As List(Of Linha_Pedido_Venda_Relatorio)
        Return Itens.GroupBy(Function(I) I.Pedido).
            Select(Function(G) New Linha_Pedido_Venda_Relatorio With {
                .Pedido = G.Key, .Data = G.First().Data, .Cliente = G.First().Cliente, .Situacao = G.First().Situacao,
                .Quantidade = G.Sum(Function(I) I.Quantidade), .Saldo = G.Sum(Function(I) I.Saldo), .Valor = G.Sum(Function(I) I.Valor)}).ToList()
    End Function

    ''' <summary>Reads the items of the orders of the filters (Lista); Pesquisa_Concluida follows.</summary>
    Public Sub Pesquisar_Pedido_Venda()
        Validar_Periodo()
        Dim Inicio = Data_Inicial.Value.Date, Fim = Data_Final.Value.Date.AddDays(1)
        Dim Saida = CStr(Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Operacao.Saida))
        Dim Tipos_Pedido = {Enumerador.Operacao_Saida.Pedido_Venda, Enumerador.Operacao_Saida.PEDIDO_DE_VENDA}.Select(Function(T) CStr(Ex_Enumeradores.Ler_Codigo(T))).ToList()
        Dim Filial = Chave_Filtro(Detalhe_Filial), Cliente = Chave_Filtro(Detalhe_Cliente), Numero = CInt(Pedido)
        Dim Erro As Exception = Nothing
        Try
            Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
                Dim Lidos = (From M In Contexto.Set(Of Movimento)().AsNoTracking()
                             Join V In Contexto.Set(Of View_Movimento_Pesquisa)() On V.Ordem_Movimento Equals M.Ordem
                             Join O In Contexto.Set(Of Operacoes)() On V.Ordem_Operacao Equals O.Ordem
                             Join I In Contexto.Set(Of View_Movimento_Prod_Serv)() On I.Ordem_Movimento Equals M.Ordem
                             Group Join C In Contexto.Set(Of Cli_For)() On M.Ordem_Cli_For Equals C.Ordem Into Clientes = Group
                             From C In Clientes.DefaultIfEmpty()
                             Where M.Entrada_Saida = Saida AndAlso Tipos_Pedido.Contains(O.Tipo) AndAlso Not M.Apagado AndAlso
                                   Not I.Linha_Excluida AndAlso M.Data >= Inicio AndAlso M.Data < Fim AndAlso
                                   (Filial = 0 OrElse M.Ordem_Filial = Filial) AndAlso (Cliente = 0 OrElse M.Ordem_Cli_For = Cliente) AndAlso
                                   (Numero = 0 OrElse M.Sequencia = Numero)
                             Select M.Ordem, M.Sequencia, M.Data, Codigo_Cliente = C.Codigo, Nome_Cliente = C.Nome, V.Estoque_Efetivado, V.Desefetivado,
                                    I.Numero_Linha, I.Codigo, I.Nome, I.Quantidade, I.Saldo, I.Preco_Total_Com_Desconto).ToList()
                ' An order nothing was delivered of keeps no balance in its items (the delivery writes it): all of it is to deliver.
                Dim Com_Saldo = Lidos.Where(Function(L) L.Saldo > 0).Select(Function(L) L.Ordem).ToList()
                ' A confirmed order counts in the stock until its last delivery, when it stops (as a cancelled one does): delivered
                ' is an order that stopped with nothing left to deliver and sales made from it.
                Dim Ordens_Lidas = Lidos.Select(Function(L) CType(L.Ordem, Integer?)).Distinct().ToList()
                Dim Com_Entrega = Contexto.Set(Of Movimento)().Where(Function(E) Ordens_Lidas.Contains(E.Ordem_Movimento_Referenciado) AndAlso Not E.Apagado).
                                  Select(Function(E) E.Ordem_Movimento_Referenciado.Value).Distinct().ToList()
                Lista = (From L In Lidos
                         Let Entregue = L.Desefetivado AndAlso Com_Entrega.Contains(L.Ordem) AndAlso Not Com_Saldo.Contains(L.Ordem)
                         Let Estado = Situacao_Pedido(Entregue, L.Desefetivado AndAlso Not Entregue)
                         Where Situacao = Situacoes.Todos OrElse Estado = Situacao
                         Select New Linha_Pedido_Venda_Relatorio With {
                             .Pedido = L.Sequencia, .Data = L.Data,
                             .Cliente = If(L.Codigo_Cliente Is Nothing, "", L.Codigo_Cliente & " - " & L.Nome_Cliente),
                             .Situacao = Ex_Enumeradores.Ler_Nome(Estado), .Produto = L.Codigo & " - " & L.Nome,
                             .Quantidade = L.Quantidade, .Saldo = If(Estado <> Situacoes.Abertos, 0D, If(Com_Saldo.Contains(L.Ordem), L.Saldo, L.Quantidade)), .Valor = L.Preco_Total_Com_Desconto}).ToList()
            End Using
            Select Case Ordem
                Case Ordens.Pedido : Lista = Lista.OrderBy(Function(L) L.Pedido).ToList()
                Case Ordens.Cliente : Lista = Lista.OrderBy(Function(L) L.Cliente).ThenBy(Function(L) L.Data).ThenBy(Function(L) L.Pedido).ToList()
                Case Else : Lista = Lista.OrderBy(Function(L) L.Data).ThenBy(Function(L) L.Pedido).ToList()
            End Select
        Catch ex As Exception
            Erro = ex
        End Try
        RaiseEvent Pesquisa_Concluida(Me, New Pesquisa_ConcluidaEventArgs(Lista.Count, Lista, Erro))
    End Sub

    ''' <summary>Prints the orders read: their items under each order (Analitico) or one line per order (Sintetico).</summary>
    Public Sub Abrir_Relatorios()
        Dim Layout_Relatorio As New Modelo_Relatorio("Pedidos de Venda")
        If Layout = Layouts.Analitico Then
            Layout_Relatorio.Campo_Grupo = "Cabecalho_Pedido"
            Layout_Relatorio.Titulo_Grupo = "Pedido: "
            Layout_Relatorio.Coluna("Produto", "Produto").Coluna("Quantidade", "Quantidade", "N3", True).Coluna("Saldo", "A Entregar", "N3", True).
                Coluna("Valor", "Valor", "N2", True)
        Else
            Layout_Relatorio.Coluna("Pedido", "Pedido").Coluna("Data", "Data", "dd/MM/yyyy").Coluna("Cliente", "Cliente").Coluna("Situacao", "Situação").
                Coluna("Quantidade", "Quantidade", "N3", True).Coluna("Saldo", "A Entregar", "N3", True).Coluna("Valor", "Valor", "N2", True)
        End If
        Layout_Relatorio.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Layout_Relatorio.Cabecalho.Add(New Campo_Relatorio("Período") With {.Text = Data_Inicial.Value.ToString("dd/MM/yyyy") & " a " & Data_Final.Value.ToString("dd/MM/yyyy")})
        Layout_Relatorio.Filtro("Filial", Detalhe_Filial.Valor_Detalhe)
        Layout_Relatorio.Filtro("Cliente", Detalhe_Cliente.Valor_Detalhe)
        If Pedido > 0 Then Layout_Relatorio.Filtro("Pedido", CInt(Pedido))
        Layout_Relatorio.Filtro("Situação", Ex_Enumeradores.Ler_Nome(Situacao))
        Relatorio.Aplica_Imagem(Layout_Relatorio.Imagem, Layout_Relatorio.Imagem.Location, Layout_Relatorio.Imagem.Size)
        Relatorio.Abrir(If(Layout = Layouts.Sintetico, Por_Pedido(Lista), Lista), Layout_Relatorio)
    End Sub

End Class
