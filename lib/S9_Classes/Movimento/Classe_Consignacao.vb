Imports System.Collections.ObjectModel
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Movimento.Consignacao
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados
Imports Tipo_Movimento = S9_Classes.Classe_Consignacoes_Relatorios.Tipos_Movimento_Consignacao

''' <summary>
''' The settlement of the goods consigned to a customer (outputs) or by a supplier (inputs). Choosing the
''' customer (Detalhe_Cli_For_Busca) or a product (Prod_Serv_Busca) reads the balance still consigned of each product
''' (consigned less sold and returned, Lista); the quantities returned, sold (Efetivada) and consigned again are then
''' informed in the grid, by keyboard (Define_Item_Lancamento, Confirma_Item_Lancamento, Cancela_Item_Lancamento) or by
''' the reader: each read adds one to the column of the reader mode (Tipo_Lancamento_Leitor), and the modes that start
''' from the balance first move it all to their column (Transferir_Quantidade_Saldo_Coluna_Tipo_Lancamento_Leitor).
''' Consignar writes the settlement: the return, the sale (purchase) and the new consignment, as movements.
''' </summary>
Public Class Classe_Consignacao
    Inherits BindableBase

    ''' <summary>The reader modes: the column each read goes to, then the column the goods not read go to.</summary>
    Public Enum Leitura
        Nenhuma = 0
        <Enumerador(1, "Devolução / Saldo")> Devolucao_Saldo = 1
        <Enumerador(2, "Devolução / Venda")> Devolucao_Venda = 2
        <Enumerador(3, "Venda / Devolução")> Venda_Devolucao = 3
        <Enumerador(4, "Venda / Saldo")> Venda_Saldo = 4
        <Enumerador(5, "Saldo / Venda")> Saldo_Venda = 5
        <Enumerador(6, "Saldo / Devolução")> Saldo_Devolucao = 6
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

    ''' <summary>The reader modes the items screen offers (Tipo_Lancamento_Leitor takes the code of the one chosen).</summary>
    Public ReadOnly Property Tipos_Lancamento_Leitor As Lista_Combo = Ex_Enumeradores.Listar(Of Leitura)(Nothing, Function(E) CInt(E.Codigo) <> Leitura.Nenhuma)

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
        Dim Produto = If(Prod_Serv_Busca Is Nothing, 0, Prod_Serv_Busca.Ordem)
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            Dim Movimentos = Movimentos_Consignacao(Contexto, Cliente, Entrada_Saida)
            Dim Ordens = Movimentos.Keys.ToList()
            Dim Itens = Contexto.Set(Of View_Movimento_Prod_Serv)().AsNoTracking().
                Where(Function(I) Ordens.Contains(I.Ordem_Movimento) AndAlso Not I.Linha_Excluida AndAlso (Produto = 0 OrElse I.Ordem_Prod_Serv = Produto)).ToList()
            Lista = New ObservableCollection(Of Consignacao_AcertoDetalhe)(
                Itens.GroupBy(Function(I) New With {Key .Produto = If(I.Ordem_Prod_Serv, 0), Key I.Ordem_Cor, Key I.Ordem_Tamanho, Key I.Ordem_Edicao}).
                Select(Function(G)
                           Dim Ultimo = G.Where(Function(I) Movimentos(I.Ordem_Movimento) = Tipo_Movimento.Consignacao).OrderByDescending(Function(I) I.Ordem).FirstOrDefault()
                           Dim Base = If(Ultimo, G.First())
                           Dim Saldo = Saldo_Consignado(G.Select(Function(I) (Movimentos(I.Ordem_Movimento), I.Quantidade)))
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

    ''' <summary>What a product's movements leave consigned: its consignments less its returns and sales (purchases).</summary>
    Public Shared Function Saldo_Consignado(Movimentos As IEnumerable(Of (Tipo As Tipo_Movimento, Quantidade As Decimal))) As Decimal
        Return Movimentos.Sum(Function(M) If(M.Tipo = Tipo_Movimento.Consignacao, M.Quantidade, If(M.Tipo = Tipo_Movimento.Nenhum, 0D, -M.Quantidade)))
    End Function

    ''' <summary>
    ''' The customer's movements (not deleted) that are consignments, returns or sales of consigned goods of the side, by
    ''' the direction and kind the movement keeps (Entrada_Saida, Tipo_Operacao), as the consignment report tells them
    ''' (those kinds are filtered in the query, Classe_Consignacoes_Relatorios.Movimentos_Consignacao).
    ''' </summary>
    Private Shared Function Movimentos_Consignacao(Contexto As S9DbContext, Cliente As Integer, Lado As Enumerador.Tipos_Operacao) As Dictionary(Of Integer, Tipo_Movimento)
        Return Classe_Consignacoes_Relatorios.Movimentos_Consignacao(Contexto.Set(Of Movimento)().AsNoTracking(), Lado).Where(Function(M) M.Ordem_Cli_For = Cliente AndAlso Not M.Apagado).
            Select(Function(M) New With {M.Ordem, M.Entrada_Saida, M.Tipo_Operacao}).ToList().
            Select(Function(M) New With {M.Ordem, .Tipo = Classe_Consignacoes_Relatorios.Tipo_Movimento(Lado, M.Entrada_Saida, M.Tipo_Operacao)}).
            Where(Function(M) M.Tipo <> Tipo_Movimento.Nenhum).ToDictionary(Function(M) M.Ordem, Function(M) M.Tipo)
    End Function

    ''' <summary>The serial numbers of the product consigned to the customer chosen (their key and number).</summary>
    Public Function Series_Consignadas(Ordem_Prod_Serv As Integer) As List(Of KeyValuePair(Of Integer, String))
        Dim Cliente = Classe_Consignacao_Configuracoes.Ordem(Detalhe_Cli_For_Busca)
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            Dim Movimentos = Movimentos_Consignacao(Contexto, Cliente, Entrada_Saida).Where(Function(M) M.Value = Tipo_Movimento.Consignacao).Select(Function(M) M.Key).ToList()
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

#Region "Settlement"

    ''' <summary>The documents a settlement writes: the return, the sale (purchase, for inputs) and the new consignment.</summary>
    Public Enum Documento_Acerto
        Devolucao
        Efetivacao
        Consignacao
    End Enum

    ''' <summary>
    ''' Writes the settlement, dated Data_Acerto, with the operations chosen: the return of what comes back, the sale
    ''' (purchase) of what was kept and the new consignment of what goes on, each effected in stock as the settings say
    ''' (EFETIVAR_*), and keeps their sequences (Sequencia_*_Gerada). The price table given (the search had none) prices
    ''' the items. What is not informed stays consigned.
    ''' </summary>
    Public Sub Consignar(Ordem_Tabela_Preco As Integer)
        Sequencia_Devolucao_Gerada = 0
        Sequencia_Efetivacao_Gerada = 0
        Sequencia_Consignacao_Gerada = 0
        If Not Data_Acerto.HasValue Then Throw New Campo_Obrigatorio_Branco("Data de Acerto", "O campo 'Data de Acerto' deve ser preenchido.")
        For Each Item In Lista
            Item.Validar_Saldo()
        Next
        Dim Entrada = Entrada_Saida = Enumerador.Tipos_Operacao.Entrada
        Dim Lado = If(Entrada, "Entrada", "Saída")
        With Controlador_Configuracao
            Dim Operacoes As New Dictionary(Of Documento_Acerto, (Ordem As Integer, Campo As String, Efetivar As Boolean)) From {
                {Documento_Acerto.Devolucao, (Classe_Consignacao_Configuracoes.Ordem(Detalhe_Operacao_Devolucao), "Devolução - " & If(Entrada, "Saída", "Entrada"), .EFETIVAR_DEVOLUCAO)},
                {Documento_Acerto.Efetivacao, (Classe_Consignacao_Configuracoes.Ordem(Detalhe_Operacao_Venda), "Operação de " & If(Entrada, "Compra", "Venda") & " de Produtos Consignados - " & Lado, .EFETIVAR_COMPRA_VENDA)},
                {Documento_Acerto.Consignacao, (Classe_Consignacao_Configuracoes.Ordem(Detalhe_Operacao_Consignacao), "Operação de Nova Consignação - " & Lado, .EFETIVAR_NOVA_CONSIGNACAO)}}
            Dim Sequencias = Gravar_Acerto(Entrada_Saida, Classe_Consignacao_Configuracoes.Ordem(Detalhe_Cli_For_Busca), Data_Acerto.Value.Date, Lista, Operacoes, Ordem_Tabela_Preco)
            If Sequencias.Count = 0 Then Throw New Campo_Incorreto("Quantidade", "Nenhuma quantidade foi informada para o acerto.")
            Dim Sequencia = Function(D As Documento_Acerto) If(Sequencias.ContainsKey(D), Sequencias(D), 0)
            Sequencia_Devolucao_Gerada = Sequencia(Documento_Acerto.Devolucao)
            Sequencia_Efetivacao_Gerada = Sequencia(Documento_Acerto.Efetivacao)
            Sequencia_Consignacao_Gerada = Sequencia(Documento_Acerto.Consignacao)
        End With
    End Sub

    ''' <summary>
    ''' The movements a settlement of the side makes from its lines, each with its direction and kind (as the search reads
    ''' them back) and the quantity of each line: the return takes what comes back and what is consigned again (it leaves
    ''' the old consignments, to go out in the new one), the sale (purchase) what was kept, the new consignment what goes
    ''' on. Documents with no quantity are left out.
    ''' </summary>
    Public Shared Function Documentos_Acerto(Entrada_Saida As Enumerador.Tipos_Operacao, Itens As IEnumerable(Of Consignacao_AcertoDetalhe)) _
        As List(Of (Documento As Documento_Acerto, Entrada As Boolean, Tipo_Operacao As String, Quantidades As List(Of KeyValuePair(Of Consignacao_AcertoDetalhe, Decimal))))
        Dim Entrada = Entrada_Saida = Enumerador.Tipos_Operacao.Entrada
        Dim Tipos As New Dictionary(Of Documento_Acerto, (Entrada As Boolean, Tipo As [Enum], Quantidade As Func(Of Consignacao_AcertoDetalhe, Decimal))) From {
            {Documento_Acerto.Devolucao, (Not Entrada, If(Entrada, CType(Enumerador.Operacao_Saida.Devolucao_Consignado, [Enum]), Enumerador.Operacao_Entrada.Devolucao_Consignado),
                                          Function(I) I.Quantidade_Devolvida + I.Quantidade_Consignada)},
            {Documento_Acerto.Efetivacao, (Entrada, If(Entrada, CType(Enumerador.Operacao_Entrada.Compra_Consignado, [Enum]), Enumerador.Operacao_Saida.Venda_Consignado),
                                           Function(I) I.Quantidade_Efetivada)},
            {Documento_Acerto.Consignacao, (Entrada, If(Entrada, CType(Enumerador.Operacao_Entrada.Consignado, [Enum]), Enumerador.Operacao_Saida.Consignado),
                                            Function(I) I.Quantidade_Consignada)}}
        Return Tipos.Select(Function(T) (T.Key, T.Value.Entrada, CStr(Ex_Enumeradores.Ler_Codigo(T.Value.Tipo)),
                                         Itens.Where(Function(I) T.Value.Quantidade(I) > 0).Select(Function(I) New KeyValuePair(Of Consignacao_AcertoDetalhe, Decimal)(I, T.Value.Quantidade(I))).ToList())).
                     Where(Function(D) D.Item4.Count > 0).ToList()
    End Function

    ''' <summary>
    ''' Writes the movements of a settlement of the party (Cliente) through the movement controllers, each of the
    ''' operation given for it (refused, before anything is written, when missing or of the other direction, under its
    ''' Campo), effected in stock when Efetivar; the price table given (0: none) prices the items. The sequence of each
    ''' movement written.
    ''' </summary>
    Public Shared Function Gravar_Acerto(Entrada_Saida As Enumerador.Tipos_Operacao, Cliente As Integer, Data As Date, Itens As IEnumerable(Of Consignacao_AcertoDetalhe),
                                         Operacoes As Dictionary(Of Documento_Acerto, (Ordem As Integer, Campo As String, Efetivar As Boolean)), Ordem_Tabela_Preco As Integer) As Dictionary(Of Documento_Acerto, Integer)
        Dim Movimentos = Documentos_Acerto(Entrada_Saida, Itens).Select(
            Function(D) (D.Documento, Movimento:=Montar_Movimento(D.Entrada, D.Tipo_Operacao, Operacoes(D.Documento).Ordem, Operacoes(D.Documento).Campo, Cliente, Data, D.Quantidades, Ordem_Tabela_Preco))).ToList()
        Dim Sequencias As New Dictionary(Of Documento_Acerto, Integer)
        For Each D In Movimentos
            Dim Movimento = D.Movimento
            If Operacoes(D.Documento).Efetivar AndAlso Movimento.Controlador_Operacoes.Linha.Movimenta_Estoque <> 0 Then
                Classe_Movimento.Marcar_Estoque_Efetivado(Movimento.Linha, Movimento.Controlador_Itens.Lista_Produtos_Sem_Excluidos, True)
            End If
            Movimento.Gravar()
            Sequencias(D.Documento) = Movimento.Linha.Sequencia
        Next
        Return Sequencias
    End Function

    ''' <summary>A new movement of the settlement (an entry or an exit of the current branch) with the items and quantities given.</summary>
    Private Shared Function Montar_Movimento(Entrada As Boolean, Tipo_Operacao As String, Ordem_Operacao As Integer, Campo As String, Cliente As Integer, Data As Date,
                                             Quantidades As List(Of KeyValuePair(Of Consignacao_AcertoDetalhe, Decimal)), Ordem_Tabela_Preco As Integer) As Classe_Movimento
        If Ordem_Operacao = 0 Then Throw New Campo_Obrigatorio_Branco(Campo, "O campo '" & Campo & "' deve ser preenchido.")
        Dim Movimento As Classe_Movimento = If(Entrada, New Classe_Movimento_Entrada_Tela_Entrada, CType(New Classe_Movimento_Saida_Tela_Saida, Classe_Movimento))
        Movimento.Retorna_Se_Gerado_Pela_Consignacao = True
        Movimento.Nova_Linha()
        If Not Movimento.Controlador_Operacoes.Acha1_Movimento_Ordem(Ordem_Operacao) Then
            Throw New Campo_Incorreto(Campo, "A operação informada em '" & Campo & "' não é uma operação de " & Movimento.Entrada_Saida_Minusculo & ".")
        End If
        ' The movement keeps the kind the consignment searches and report read it by, whatever the operation's own kind.
        Movimento.Linha.Tipo_Operacao = Tipo_Operacao
        Movimento.Linha.Ordem_Cli_For = Cliente
        Movimento.Linha.Data = Data
        For Each Par In Quantidades
            Dim Item = Movimento.Controlador_Itens.Instanciar_Linha()
            With Item.Linha_Banco_Dados
                .Ordem_Prod_Serv = Par.Key.Ordem_Prod_Serv
                .Codigo = Par.Key.Prod_Serv_Codigo
                .Nome = Par.Key.Prod_Serv_Nome
                .Tipo = Par.Key.Prod_Serv_Tipo
                .Ordem_Cor = Par.Key.Ordem_Cor
                .Codigo_Cor = Par.Key.Cores_Codigo
                .Ordem_Tamanho = Par.Key.Ordem_Tamanho
                .Codigo_Tamanho = Par.Key.Tamanhos_Codigo
                .Ordem_Edicao = Par.Key.Ordem_Edicao
                .Codigo_Edicao = Par.Key.Edicao_Codigo
            End With
            Item.Ordem_Tabela_Preco = Par.Key.Ordem_Tabela_Preco
            Item.Preco_Unitario = Par.Key.Preco_Unitario
            Item.Quantidade = Par.Value
            Movimento.Controlador_Itens.Lista_Adiciona_Linha(Item)
        Next
        ' The movement's price table gives its items that table's prices (Classe_Movimento.Aplicar_Tabela_Preco).
        If Ordem_Tabela_Preco <> 0 Then Movimento.Linha.Ordem_Tabela_Preco = Ordem_Tabela_Preco
        Return Movimento
    End Function

#End Region

End Class
