Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The receipt of a delivery of future-delivery items: the items of the delivery movement (Ordem_Movimento) with their
''' quantities, under the customer, the delivery's number and the sales it delivers, as its settings ask
''' (Controlador_Configuracoes_Recibo_VEF). Executa_Pesquisa reads the items and opens the receipt.
''' </summary>
Public Class Classe_Recibo_Entrega_Futura_Relatorio
    Inherits S9Classe_Dados(Of View_Movimento_Prod_Serv)

    Private ReadOnly _Ordem_Movimento As Integer

    Public Sub New(Ordem_Movimento As Integer)
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
        _Ordem_Movimento = Ordem_Movimento
    End Sub

    Public ReadOnly Property Controlador_Configuracoes_Recibo_VEF As New Classe_Recibo_Entrega_Futura_Configuracoes

    ''' <summary>One line of the receipt.</summary>
    Public Class Linha_Recibo
        Public Property Codigo As String
        Public Property Nome As String
        Public Property Quantidade As Decimal
        Public Property Lotes As String
    End Class

    ''' <summary>The items of the delivery, in their order.</summary>
    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Dim Ordem = _Ordem_Movimento
        Return Contexto_Pesquisa.Set(Of View_Movimento_Prod_Serv)().Where(Function(I) I.Ordem_Movimento = Ordem AndAlso Not I.Linha_Excluida).
            OrderBy(Function(I) I.Numero_Linha)
    End Function

    ''' <summary>Reads the items of the delivery (Monta_Query_Pro when Consulta is Nothing) and opens the receipt.</summary>
    Public Overrides Sub Executa_Pesquisa(Optional Consulta As IQueryable = Nothing, Optional Pagina As Integer = 0, Optional Atualizar As Boolean = False,
                                          Optional Sem_Rastreamento As Boolean = False, Optional Acrescentar As Boolean = False,
                                          Optional Selecionar_Primeira As Boolean = False, Optional Sem_Evento As Boolean = False)
        MyBase.Executa_Pesquisa(If(Consulta, Monta_Query_Pro(Contexto_Lista)), Math.Max(1, Pagina), Atualizar, Sem_Rastreamento, Acrescentar, Selecionar_Primeira, Sem_Evento)
        Dim Movimento As Movimento
        Dim Cliente As Cli_For
        Dim Lotes As List(Of View_Movimento_Prod_Serv_Lote)
        Using Contexto = S9DbContext.Conectar(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
            Dim Ordem = _Ordem_Movimento
            Movimento = Contexto.Set(Of Movimento)().AsNoTracking().FirstOrDefault(Function(M) M.Ordem = Ordem)
            Dim Ordem_Cli_For = If(Movimento Is Nothing, 0, Movimento.Ordem_Cli_For)
            Cliente = Contexto.Set(Of Cli_For)().AsNoTracking().FirstOrDefault(Function(C) C.Ordem = Ordem_Cli_For)
            Lotes = Contexto.Set(Of View_Movimento_Prod_Serv_Lote)().AsNoTracking().Where(Function(L) L.Ordem_Movimento = Ordem).ToList()
        End Using
        Dim Linhas = Lista.Cast(Of View_Movimento_Prod_Serv)().Select(Function(I) Linha_Do_Item(I, Lotes.Where(Function(L) L.Ordem_Movimento_Prod_Serv = I.Ordem))).ToList()
        Dim Abrir As Action = Sub() Imprimir(Movimento, Cliente, Linhas)
        If Windows.Application.Current IsNot Nothing Then Windows.Application.Current.Dispatcher.Invoke(Abrir) Else Abrir()
    End Sub

    ''' <summary>The line of an item: its lots (each with its quantity) written out.</summary>
    Public Shared Function Linha_Do_Item(Item As View_Movimento_Prod_Serv, Lotes As IEnumerable(Of View_Movimento_Prod_Serv_Lote)) As Linha_Recibo
        Return New Linha_Recibo With {.Codigo = Item.Codigo, .Nome = Item.Nome, .Quantidade = Item.Quantidade,
                                      .Lotes = String.Join(", ", Lotes.Select(Function(L) L.Lote & " (" & L.Quantidade_Itens & ")"))}
    End Function

    Private Sub Imprimir(Movimento As Movimento, Cliente As Cli_For, Linhas As List(Of Linha_Recibo))
        Dim Config = Controlador_Configuracoes_Recibo_VEF
        Dim Layout As New Modelo_Relatorio("Recibo de Entrega de Itens")
        Layout.Coluna("Codigo", "Código").Coluna("Nome", "Produto / Serviço")
        If Config.IMPRIMIR_LOTE Then Layout.Coluna("Lotes", "Lotes")
        Layout.Coluna("Quantidade", "Quantidade", "N3", True)
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        If Not String.IsNullOrEmpty(Config.LINHA1) Then Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Config.LINHA1})
        If Movimento IsNot Nothing Then
            Layout.Filtro("Entrega", Movimento.Sequencia)
            If Config.IMPRIMIR_DATA Then Layout.Filtro("Data", Movimento.Data, "dd/MM/yyyy")
            Layout.Filtro("Vendas", Movimento.Observacao)
        End If
        If Cliente IsNot Nothing Then Layout.Filtro("Cliente", Cliente.Codigo & " - " & Cliente.Nome)
        If Config.IMPRIMIR_ASSINATURA Then Layout.Filtro("Recebi os itens abaixo", "Assinatura: ________________________________________")
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        Relatorio.Abrir(Linhas, Layout)
    End Sub

End Class
