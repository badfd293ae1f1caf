Imports System.Collections.ObjectModel
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Movimento.Consignacao
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' The settlement of the goods consigned to a customer (outputs) or by a supplier (inputs), J042. Choosing the
''' customer (Detalhe_Cli_For_Busca) or a product (Prod_Serv_Busca) reads the balance still consigned of each product
''' (consigned less sold and returned, Lista); the quantities returned, sold (Efetivada) and consigned again are then
''' informed in the grid, by keyboard (Define_Item_Lancamento, Confirma_Item_Lancamento, Cancela_Item_Lancamento) or by
''' the reader: each read adds one to the column of the reader mode (Tipo_Lancamento_Leitor), and the modes that start
''' from the balance first move it all to their column (Transferir_Quantidade_Saldo_Coluna_Tipo_Lancamento_Leitor).
''' </summary>
Public Class Classe_Consignacao
    Inherits BindableBase

    ''' <summary>The reader modes: the column each read goes to, then the column the goods not read go to.</summary>
    Public Enum Leitura
        Nenhuma = 0
        Devolucao_Saldo = 1
        Devolucao_Venda = 2
        Venda_Devolucao = 3
        Venda_Saldo = 4
        Saldo_Venda = 5
        Saldo_Devolucao = 6
    End Enum

    Private _Lista As New ObservableCollection(Of Consignacao_AcertoDetalhe)
    Private _Item_Selecionado As Consignacao_AcertoDetalhe
    Private _Prod_Serv_Busca As Funcoes_Util_Dados.Retorno_Encontra_Produto
    Private _Tipo_Preco_Busca As Tipo_Preco
    Private _Tipo_Lancamento As Tipo_Lancamento = Tipo_Lancamento.Grade
    Private _Tipo_Lancamento_Leitor As Integer
    Private _Data_Acerto As Date? = Date.Today
    Private _Bloquear_Acerto As Boolean
    Private _Item_Lancamento As Consignacao_AcertoDetalhe
    Private _Quantidades_Antes_Lancamento As Decimal()
    Private _Usou_Leitor As Boolean
    Private _Saldo_Transferido As Boolean

    Public Sub New(Entrada_Saida As Enumerador.Tipos_Operacao)
        Me.Entrada_Saida = Entrada_Saida
        Controlador_Configuracao = New Classe_Consignacao_Configuracoes(Entrada_Saida)
        Detalhe_Operacao_Venda.Valor_Salvar = Operacao_Padrao(Controlador_Configuracao.Detalhe_Operacao_Compra_Venda)
        Detalhe_Operacao_Devolucao.Valor_Salvar = Operacao_Padrao(Controlador_Configuracao.Detalhe_Operacao_Devolucao)
        Detalhe_Operacao_Consignacao.Valor_Salvar = Operacao_Padrao(Controlador_Configuracao.Detalhe_Operacao_Consignacao)
        _Tipo_Preco_Busca = If(Controlador_Configuracao.USAR_PRECO_CONSIGNACAO, Tipo_Preco.COM_PRECO, Tipo_Preco.SEM_PRECO)
        AddHandler Detalhe_Cli_For_Busca.Valor_SalvarChanged, Sub() Pesquisar()
    End Sub

    Private Shared Function Operacao_Padrao(Detalhe As Detalhes_Sub_Tabela) As Object
        Dim Ordem = Classe_Consignacao_Configuracoes.Ordem(Detalhe)
        Return If(Ordem = 0, Nothing, CObj(Ordem))
    End Function

    Public ReadOnly Property Entrada_Saida As Enumerador.Tipos_Operacao
    Public ReadOnly Property Controlador_Configuracao As Classe_Consignacao_Configuracoes

    ''' <summary>The customer (supplier, for inputs) whose consignments are settled.</summary>
    Public ReadOnly Property Detalhe_Cli_For_Busca As New Detalhes_Sub_Tabela(Of Cli_For)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

    Public ReadOnly Property Detalhe_Operacao_Venda As New Detalhes_Sub_Tabela(Of Operacoes)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Operacao_Devolucao As New Detalhes_Sub_Tabela(Of Operacoes)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Operacao_Consignacao As New Detalhes_Sub_Tabela(Of Operacoes)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

    ''' <summary>The sequences of the sale (purchase), return and new consignment a settlement made (0: none made).</summary>
    Public Property Sequencia_Efetivacao_Gerada As Integer
    Public Property Sequencia_Devolucao_Gerada As Integer
    Public Property Sequencia_Consignacao_Gerada As Integer

    Public Property Lista As ObservableCollection(Of Consignacao_AcertoDetalhe)
        Get
            Return _Lista
        End Get
        Set(value As ObservableCollection(Of Consignacao_AcertoDetalhe))
            SetProperty(_Lista, value)
        End Set
    End Property

    Public Property Item_Selecionado As Consignacao_AcertoDetalhe
        Get
            Return _Item_Selecionado
        End Get
        Set(value As Consignacao_AcertoDetalhe)
            SetProperty(_Item_Selecionado, value)
        End Set
    End Property

    ''' <summary>The product the search is narrowed to (none: all the consigned products).</summary>
    Public Property Prod_Serv_Busca As Funcoes_Util_Dados.Retorno_Encontra_Produto
        Get
            Return _Prod_Serv_Busca
        End Get
        Set(value As Funcoes_Util_Dados.Retorno_Encontra_Produto)
            SetProperty(_Prod_Serv_Busca, value)
            Pesquisar()
        End Set
    End Property

    Public Property Tipo_Preco_Busca As Tipo_Preco
        Get
            Return _Tipo_Preco_Busca
        End Get
        Set(value As Tipo_Preco)
            SetProperty(_Tipo_Preco_Busca, value)
        End Set
    End Property

    Public Property Tipo_Lancamento As Tipo_Lancamento
        Get
            Return _Tipo_Lancamento
        End Get
        Set(value As Tipo_Lancamento)
            SetProperty(_Tipo_Lancamento, value)
        End Set
    End Property

    ''' <summary>The reader mode chosen (Leitura; 0: none).</summary>
    Public Property Tipo_Lancamento_Leitor As Integer
        Get
            Return _Tipo_Lancamento_Leitor
        End Get
        Set(value As Integer)
            If value <> _Tipo_Lancamento_Leitor Then _Saldo_Transferido = False
            SetProperty(_Tipo_Lancamento_Leitor, value)
        End Set
    End Property

    Public Property Data_Acerto As Date?
        Get
            Return _Data_Acerto
        End Get
        Set(value As Date?)
            SetProperty(_Data_Acerto, value)
        End Set
    End Property

    ''' <summary>While set, the totals are not calculated again on each change of tab.</summary>
    Public Property Bloquear_Acerto As Boolean
        Get
            Return _Bloquear_Acerto
        End Get
        Set(value As Boolean)
            SetProperty(_Bloquear_Acerto, value)
        End Set
    End Property

    ''' <summary>The product read or typed for the next entry.</summary>
    Public Property Prod_Serv_Lancamento As Funcoes_Util_Dados.Retorno_Encontra_Produto

    Public ReadOnly Property Quantidade_Devolvida As Decimal
        Get
            Return Lista.Sum(Function(I) I.Quantidade_Devolvida)
        End Get
    End Property

    Public ReadOnly Property Quantidade_Efetivada As Decimal
        Get
            Return Lista.Sum(Function(I) I.Quantidade_Efetivada)
        End Get
    End Property

    Public ReadOnly Property Quantidade_Consignada As Decimal
        Get
            Return Lista.Sum(Function(I) I.Quantidade_Consignada)
        End Get
    End Property

    Public ReadOnly Property Valor_Efetivado As Decimal
        Get
            Return Lista.Sum(Function(I) I.Valor_Efetivado)
        End Get
    End Property

#Region "Search"

    Private Function Codigos_Operacao() As (Consignado As String, Efetivado As String, Devolvido As String)
        If Entrada_Saida = Enumerador.Tipos_Operacao.Entrada Then
            Return (CStr(Ex_Enumeradores.Ler_Codigo(Enumerador.Operacao_Entrada.Consignado)), CStr(Ex_Enumeradores.Ler_Codigo(Enumerador.Operacao_Entrada.Compra_Consignado)),
                    CStr(Ex_Enumeradores.Ler_Codigo(Enumerador.Operacao_Entrada.Devolucao_Consignado)))
        End If
        Return (CStr(Ex_Enumeradores.Ler_Codigo(Enumerador.Operacao_Saida.Consignado)), CStr(Ex_Enumeradores.Ler_Codigo(Enumerador.Operacao_Saida.Venda_Consignado)),
                CStr(Ex_Enumeradores.Ler_Codigo(Enumerador.Operacao_Saida.Devolucao_Consignado)))
    End Function

    ''' <summary>
    ''' Reads the balance consigned to the customer chosen, one line per product (colour, size, edition): what its
    ''' consignments hold less what was already sold or returned from them; the product chosen alone when there is one.
    ''' </summary>
    Public Sub Pesquisar()
        Dim Cliente = Classe_Consignacao_Configuracoes.Ordem(Detalhe_Cli_For_Busca)
        If Cliente = 0 Then
            Lista = New ObservableCollection(Of Consignacao_AcertoDetalhe)
            Exit Sub
        End If
        Dim Codigos = Codigos_Operacao()
        Dim Consignado = Codigos.Consignado, Efetivado = Codigos.Efetivado, Devolvido = Codigos.Devolvido
        Dim Produto = If(Prod_Serv_Busca Is Nothing, 0, Prod_Serv_Busca.Ordem)
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            Dim Movimentos = Movimentos_Consignacao(Contexto, Cliente).Where(Function(M) M.Tipo = Consignado OrElse M.Tipo = Efetivado OrElse M.Tipo = Devolvido).
                                                           Distinct().ToList().ToDictionary(Function(M) M.Ordem, Function(M) M.Tipo)
            Dim Ordens = Movimentos.Keys.ToList()
            Dim Itens = Contexto.Set(Of View_Movimento_Prod_Serv)().AsNoTracking().
                Where(Function(I) Ordens.Contains(I.Ordem_Movimento) AndAlso Not I.Linha_Excluida AndAlso (Produto = 0 OrElse I.Ordem_Prod_Serv = Produto)).ToList()
            Lista = New ObservableCollection(Of Consignacao_AcertoDetalhe)(
                Itens.GroupBy(Function(I) New With {Key .Produto = If(I.Ordem_Prod_Serv, 0), Key I.Ordem_Cor, Key I.Ordem_Tamanho, Key I.Ordem_Edicao}).
                Select(Function(G)
                           Dim Ultimo = G.Where(Function(I) Movimentos(I.Ordem_Movimento) = Consignado).OrderByDescending(Function(I) I.Ordem).FirstOrDefault()
                           Dim Base = If(Ultimo, G.First())
                           Dim Saldo = G.Sum(Function(I) If(Movimentos(I.Ordem_Movimento) = Consignado, I.Quantidade, -I.Quantidade))
                           Return New Consignacao_AcertoDetalhe With {
                               .Ordem_Prod_Serv = G.Key.Produto, .Prod_Serv_Codigo = Base.Codigo, .Prod_Serv_Nome = Base.Nome, .Prod_Serv_Tipo = Base.Tipo,
                               .Ordem_Cor = G.Key.Ordem_Cor, .Cores_Codigo = If(Base.Codigo_Cor, ""), .Ordem_Tamanho = G.Key.Ordem_Tamanho, .Tamanhos_Codigo = If(Base.Codigo_Tamanho, ""),
                               .Ordem_Edicao = G.Key.Ordem_Edicao, .Edicao_Codigo = If(Base.Codigo_Edicao, ""),
                               .Ordem_Tabela_Preco = If(Tipo_Preco_Busca = Tipo_Preco.SEM_PRECO, 0, Base.Ordem_Tabela_Preco),
                               .Preco_Unitario = Base.Preco_Unitario, .Quantidade_Saldo = Saldo}
                       End Function).
                Where(Function(I) I.Quantidade_Saldo > 0).OrderBy(Function(I) I.Prod_Serv_Nome).ToList())
        End Using
        _Usou_Leitor = False
        _Saldo_Transferido = False
        Atualiza_Calculados()
    End Sub

    ''' <summary>
    ''' The customer's movements with the kind of their operation (Operacoes.Tipo, through the movement's search row).
    ''' </summary>
    Private Shared Function Movimentos_Consignacao(Contexto As S9DbContext, Cliente As Integer) As IQueryable(Of Movimento_Tipo_Consignacao)
        Return From M In Contexto.Set(Of Movimento)()
               Join V In Contexto.Set(Of View_Movimento_Pesquisa)() On V.Ordem_Movimento Equals M.Ordem
               Join O In Contexto.Set(Of Operacoes)() On V.Ordem_Operacao Equals O.Ordem
               Where M.Ordem_Cli_For = Cliente
               Select New Movimento_Tipo_Consignacao With {.Ordem = M.Ordem, .Tipo = O.Tipo}
    End Function

    Private Class Movimento_Tipo_Consignacao
        Public Property Ordem As Integer
        Public Property Tipo As String
    End Class

    ''' <summary>The serial numbers of the product consigned to the customer chosen (their key and number).</summary>
    Public Function Series_Consignadas(Ordem_Prod_Serv As Integer) As List(Of KeyValuePair(Of Integer, String))
        Dim Cliente = Classe_Consignacao_Configuracoes.Ordem(Detalhe_Cli_For_Busca)
        Dim Consignado = Codigos_Operacao().Consignado
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            Dim Movimentos = Movimentos_Consignacao(Contexto, Cliente).Where(Function(M) M.Tipo = Consignado).Select(Function(M) M.Ordem)
            Return Contexto.Set(Of View_Movimento_Prod_Serv_Serie)().AsNoTracking().
                Where(Function(S) S.Ordem_Prod_Serv = Ordem_Prod_Serv AndAlso Movimentos.Contains(S.Ordem_Movimento)).
                Select(Function(S) New With {S.Ordem_Prod_Serv_Serie, S.Serie}).Distinct().ToList().
                Select(Function(S) New KeyValuePair(Of Integer, String)(S.Ordem_Prod_Serv_Serie, S.Serie)).ToList()
        End Using
    End Function

    ''' <summary>Tells the totals (and each line's balance not informed) again.</summary>
    Public Sub Atualiza_Calculados()
        For Each Item In Lista
            Item.Envia_Propriedade_Alterada("Quantidade_Restante")
        Next
        Envia_Propriedade_Alterada("Quantidade_Devolvida")
        Envia_Propriedade_Alterada("Quantidade_Efetivada")
        Envia_Propriedade_Alterada("Quantidade_Consignada")
        Envia_Propriedade_Alterada("Valor_Efetivado")
    End Sub

#End Region

#Region "Entry"

    ''' <summary>The reader mode chosen must be allowed by the settings.</summary>
    Public Sub Validar_Configuracoes_Leitor()
        Dim Modo = CType(Tipo_Lancamento_Leitor, Leitura)
        If Modo = Leitura.Nenhuma Then Exit Sub
        If Not Controlador_Configuracao.PERMITE_ACERTO_RESUMIDO Then Throw New Campo_Incorreto("Leitor", "O acerto resumido não é permitido nas configurações.")
        If Not Controlador_Configuracao.LEITOR_PERMITIDO(Modo) Then Throw New Campo_Incorreto("Leitor", "Esta opção de leitura não é permitida nas configurações do acerto.")
    End Sub

    ''' <summary>Quantities were informed before the reader was first used (the reader starts from a clean settlement).</summary>
    Public ReadOnly Property Movimentou_Produtos_Consignados_Antes_Utilizar_Leitor As Boolean
        Get
            If _Usou_Leitor OrElse Tipo_Lancamento <> Tipo_Lancamento.Leitor_Code_Pro Then Return False
            Return Lista.Any(Function(I) I.Quantidade_Devolvida <> 0 OrElse I.Quantidade_Efetivada <> 0 OrElse I.Quantidade_Consignada <> 0)
        End Get
    End Property

    ''' <summary>The reader mode starts from the balance (read goods stay consigned) and the balance was not yet moved to its column.</summary>
    Public ReadOnly Property Trocou_Tipo_Lancamento_Leitor_Saldo As Boolean
        Get
            Dim Modo = CType(Tipo_Lancamento_Leitor, Leitura)
            Return (Modo = Leitura.Saldo_Venda OrElse Modo = Leitura.Saldo_Devolucao) AndAlso Not _Saldo_Transferido
        End Get
    End Property

    ''' <summary>Moves the balance of every product to the column the goods not read go to (sold or returned).</summary>
    Public Sub Transferir_Quantidade_Saldo_Coluna_Tipo_Lancamento_Leitor()
        Dim Modo = CType(Tipo_Lancamento_Leitor, Leitura)
        For Each Item In Lista
            Item.Quantidade_Consignada = 0
            Item.Quantidade_Efetivada = If(Modo = Leitura.Saldo_Venda, Item.Quantidade_Saldo, 0D)
            Item.Quantidade_Devolvida = If(Modo = Leitura.Saldo_Devolucao, Item.Quantidade_Saldo, 0D)
        Next
        _Saldo_Transferido = True
        Atualiza_Calculados()
    End Sub

    ''' <summary>Finds the line of the product read or typed (with its serial number or lot, when it has one).</summary>
    Public Sub Localiza_Prod_Serv_Lancamento(Serie As String, Lote As String)
        Dim P = Prod_Serv_Lancamento
        If P Is Nothing OrElse P.Ordem = 0 Then Throw New Campo_Obrigatorio_Branco("Produto", "O campo 'Produto' deve ser preenchido.")
        Dim Serie_Lida = If(Serie, ""), Lote_Lido = If(Lote, "")
        Dim Candidatos = Lista.Where(Function(I) I.Ordem_Prod_Serv = P.Ordem AndAlso (P.Ordem_Cor = 0 OrElse I.Ordem_Cor = P.Ordem_Cor) AndAlso
                                         (P.Ordem_Tamanho = 0 OrElse I.Ordem_Tamanho = P.Ordem_Tamanho) AndAlso (P.Ordem_Edicao = 0 OrElse I.Ordem_Edicao = P.Ordem_Edicao)).ToList()
        Dim Item = Candidatos.FirstOrDefault(Function(I) (Serie_Lida = "" OrElse I.Serie = "" OrElse I.Serie = Serie_Lida) AndAlso (Lote_Lido = "" OrElse I.Lote = "" OrElse I.Lote = Lote_Lido))
        If Item Is Nothing Then Throw New Campo_Incorreto("Produto", "O produto " & P.Codigo & " não consta nas consignações deste acerto.")
        If Serie_Lida <> "" Then Item.Serie = Serie_Lida
        If Lote_Lido <> "" Then Item.Lote = Lote_Lido
        _Item_Lancamento = Item
    End Sub

    ''' <summary>The line found becomes the one chosen, and its quantities are kept to be restored if the entry is cancelled.</summary>
    Public Sub Define_Item_Lancamento()
        If _Item_Lancamento Is Nothing Then Exit Sub
        _Quantidades_Antes_Lancamento = {_Item_Lancamento.Quantidade_Devolvida, _Item_Lancamento.Quantidade_Efetivada, _Item_Lancamento.Quantidade_Consignada}
        Item_Selecionado = _Item_Lancamento
    End Sub

    ''' <summary>One read: one unit to the column of the reader mode (out of the balance column for the modes that start from it).</summary>
    Public Sub Alterar_Quantidades_Saldos_Leitor()
        Dim Item = _Item_Lancamento
        If Item Is Nothing Then Exit Sub
        _Usou_Leitor = True
        Select Case CType(Tipo_Lancamento_Leitor, Leitura)
            Case Leitura.Devolucao_Saldo, Leitura.Devolucao_Venda
                Item.Quantidade_Devolvida += 1
            Case Leitura.Venda_Devolucao, Leitura.Venda_Saldo
                Item.Quantidade_Efetivada += 1
            Case Leitura.Saldo_Venda
                Item.Quantidade_Efetivada -= 1
                Item.Quantidade_Consignada += 1
            Case Leitura.Saldo_Devolucao
                Item.Quantidade_Devolvida -= 1
                Item.Quantidade_Consignada += 1
            Case Else
                Throw New Campo_Obrigatorio_Branco("Leitor", "Selecione o que está sendo informado pelo leitor.")
        End Select
        Item.Validar_Saldo()
    End Sub

    ''' <summary>Accepts the entry of the line chosen (its quantities must fit its balance).</summary>
    Public Sub Confirma_Item_Lancamento()
        If _Item_Lancamento Is Nothing Then Exit Sub
        _Item_Lancamento.Validar_Saldo()
        _Item_Lancamento = Nothing
        _Quantidades_Antes_Lancamento = Nothing
        Atualiza_Calculados()
    End Sub

    ''' <summary>Drops the entry: the line chosen gets back the quantities it had before it.</summary>
    Public Sub Cancela_Item_Lancamento()
        If _Item_Lancamento IsNot Nothing AndAlso _Quantidades_Antes_Lancamento IsNot Nothing Then
            _Item_Lancamento.Quantidade_Devolvida = _Quantidades_Antes_Lancamento(0)
            _Item_Lancamento.Quantidade_Efetivada = _Quantidades_Antes_Lancamento(1)
            _Item_Lancamento.Quantidade_Consignada = _Quantidades_Antes_Lancamento(2)
        End If
        _Item_Lancamento = Nothing
        _Quantidades_Antes_Lancamento = Nothing
        Atualiza_Calculados()
    End Sub

    ''' <summary>What is not yet informed of each product is sold.</summary>
    Public Sub Transformar_Nao_Informados_Venda()
        For Each Item In Lista
            If Item.Quantidade_Restante > 0 Then Item.Quantidade_Efetivada += Item.Quantidade_Restante
        Next
        Atualiza_Calculados()
    End Sub

#End Region

End Class
