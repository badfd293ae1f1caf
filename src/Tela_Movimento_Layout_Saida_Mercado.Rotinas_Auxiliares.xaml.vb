' Holds the sale screen's helper routines. These are small casts and key selectors used as
' delegates, event handlers that forward to named button routines, and guarded flows for
' discounts, swaps, fiscal documents, tickets, booklets, slips, service-order import, receiving
' and saving. Most action routines check Controlador_Movimento's line and settings, show an
' "Atenção" dialog and leave on the first refusal, and otherwise open a panel over
' Tela_Raiz/Tela_Em_Si, or over the shortcut screen's grids when it is a child of Tela_Raiz, and
' then log. State shared between calls lives in the panel fields, Acao_Apos_Ticket,
' _Iniciado_Receber and Retorno_ConsultaNF. Several flows are split between a starting routine and
' an event callback, for example a custom booklet (observations panel, Confirmou, layout search,
' print) and a ticket (checks, layout choice, Busca_Basico_Ticket_Selecionou_Entidade).
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classe_Dados.Util.Log.[Enum]
Imports S9_Classes
Imports S9_Funcoes
Imports JaltaRio_Funcoes
Imports JaltaRioControls
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Partial Public Class Tela_Movimento_Layout_Saida_Mercado
    Inherits JaltaRioTela_Acoplavel

    '*************************************
    '        VARIÁVEIS DE TELA
    '*************************************

    Private Shared Function ToMovimentoItem2(Item As Object) As Movimento_Item
        ' The implicit Object-to-Movimento_Item conversion needs Option Strict Off. An object of
        ' another type fails here with InvalidCastException, and Nothing comes back as Nothing.
        Return Item
    End Function

    ''' <summary>
    ''' Key selector for a price-table ordering or grouping. A Nothing item, or an item without
    ''' Linha_Banco_Dados, throws NullReferenceException when the selector runs.
    ''' </summary>
    Private Shared Function GetPriceTableOrder2(Item As Movimento_Item) As Integer
        Return Item.Linha_Banco_Dados.Ordem_Tabela_Preco
    End Function

    ''' <summary>
    ''' Sets the payment panel's warning and its editable state from the sale permissions and the
    ''' financial flags. Does nothing while the panel field is Nothing.
    ''' </summary>
    Private Sub UpdateRecebimentoPagamentoState()
        If UC_Recebimento_Pagamento IsNot Nothing Then
            ' The warning shows only when the user may neither save the payment form nor receive
            ' sales. Hidden, unlike Collapsed, keeps the warning's space in the layout.
            UC_Recebimento_Pagamento.Aviso_Financ_Movimento.Visibility = If(Not Controlador_Movimento_Tela_Saida.Permissoes_Movimento.VENDAS_PODE_GRAVAR_FORMA_PAGTO(False, Nothing) AndAlso Not Controlador_Movimento_Tela_Saida.Permissoes_Movimento.VENDAS_PODE_RECEBER_VENDAS(False, Nothing), Visibility.Visible, Visibility.Hidden)
            If Not Controlador_Movimento_Tela_Saida.Permissoes_Movimento.VENDAS_PODE_GRAVAR_FORMA_PAGTO(False, Nothing) AndAlso Not Controlador_Movimento_Tela_Saida.Permissoes_Movimento.VENDAS_PODE_RECEBER_VENDAS(False, Nothing) Then
                UC_Recebimento_Pagamento.Campos_Habilitados = False
            Else
                ' With either permission, the fields stay editable only while the financial part
                ' is neither effected nor reversed. For example, Efetivado_Financeiro True with
                ' Desefetivado_Financeiro False gives Not True, so the fields are locked.
                UC_Recebimento_Pagamento.Campos_Habilitados = Not (Controlador_Movimento.Linha.Efetivado_Financeiro Or Controlador_Movimento.Linha.Desefetivado_Financeiro)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Key selector on the first salesperson's Ordem of an item line. It throws when the item or
    ''' its Linha_Banco_Dados is Nothing.
    ''' </summary>
    Private Shared Function GetSellerOrder(Itens As Movimento_Item) As Integer
        Return Itens.Linha_Banco_Dados.Ordem_Vendedor
    End Function

    ''' <summary>
    ''' Identity projection of an Integer, for places that need a key or element selector delegate
    ''' rather than a lambda.
    ''' </summary>
    Private Shared Function SelectIntKey(F As Integer) As Integer
        Return F
    End Function

    ''' <summary>
    ''' Same as GetSellerOrder but for the second salesperson's Ordem.
    ''' </summary>
    Private Shared Function GetSecondSellerOrder(Itens As Movimento_Item) As Integer
        Return Itens.Linha_Banco_Dados.Ordem_Vendedor2
    End Function

    Private Shared Function SelectSecondIntKey(F As Integer) As Integer
        Return F
    End Function

    ''' <summary>
    ''' Both assignments act on the item line currently held by Controlador_Itens. The flag is
    ''' raised on every call, even when Valor equals the price already there.
    ''' </summary>
    Private Sub SetUnitPrice(Valor As Decimal)
        Controlador_Movimento.Controlador_Itens.Linha.Preco_Unitario = Valor
        Controlador_Movimento.Controlador_Itens.Linha.Alterou_Preco = True
    End Sub

    Private Sub ShowSavingAndSave()
        ' The new wait indicator replaces any earlier one kept in _Espera_Gravacao, so later code
        ' reaches the one shown for this save.
        _Espera_Gravacao = New Espera_Circular()

        ' The indicator is shown over the payment panel's own Tela_Em_Si, so
        ' _UC_Recebimento_Pagamento must be set when this runs. The save starts only after the
        ' indicator has been passed to Exibir_Tela.
        Exibir_Tela(_Espera_Gravacao, Tela_Raiz, _UC_Recebimento_Pagamento.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
        Realiza_Gravacao()
    End Sub

    Private Sub RequestClientDataThenFocusSearch()
        ' FocusProductSearch is handed over as the continuation, so the product search gets focus
        ' once the customer-data step finishes.
        Chamar_Tela_Dados_Cliente_Se_Necessario(AddressOf FocusProductSearch)
    End Sub

    Private Sub FocusProductSearch()
        _UC_Movimento_Prod_Serv_Cabecalho.Busca_ProdServ.Focus()
    End Sub

    Private Sub ScrollListToLastItem()
        ' Needs at least one item. With an empty list the index is -1 and the Items indexer
        ' throws.
        ListBox_Produtos_Comprados.ScrollIntoView(ListBox_Produtos_Comprados.Items(ListBox_Produtos_Comprados.Items.Count - 1))
    End Sub

    Private Shared Function ToFinanceiroContas(i As Object) As IFinanceiro_Contas
        ' Cast helper with the same conversion rule as ToMovimentoItem2: a wrong type throws and
        ' Nothing passes through.
        Return i
    End Function

    Private Shared Function GetFinanceiroContasOrder(i As IFinanceiro_Contas) As Integer
        ' Key selector on the account's Ordem, typed against the IFinanceiro_Contas interface so
        ' any account implementation can be ordered.
        Return i.Ordem
    End Function

    Private Shared Function ToFinanceiroContasItem(i As Object) As IFinanceiro_Contas
        Return i
    End Function

    Private Shared Function GetFinanceiroContasItemOrder(i As IFinanceiro_Contas) As Integer
        Return i.Ordem
    End Function

    Private Sub MoveFocusToNextAfterPrint()
        Mover_Foco_Proximo()
    End Sub

    Private Sub FocusFirstObservacao()
        ' Targets the first observation box of the booklet observations panel. The panel field
        ' must already hold a panel.
        _UC_Observacoes_Carne.Text_Observacao_1.Focus()
    End Sub

    Private Shared Sub RethrowException(ex As Exception)
        Throw ex
    End Sub

    Private Sub FocusObservacaoField()
        _UC_Observacoes_Carne.Text_Observacao_1.Focus()
    End Sub

    Private Shared Sub RethrowError(ex As Exception)
        Throw ex
    End Sub

    Private Sub ShowNoCarneSelectedDialog()
        ' Used as the failure callback of Impressao_Carne_Customizada. Any exception raised while
        ' printing booklets therefore ends in this fixed message, not the exception's own text.
        Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Não é possível realizar a impressão. Selecione um movimento que contenha carnês.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Nothing, Nothing, "", TextAlignment.Center, False, True, False)
    End Sub

    Private Shared Function GetEmissionDate(Data_Nota As Movimento_Documentos_Fiscais) As Date
        ' Reading .Value of an empty Nullable(Of Date) throws InvalidOperationException, so a
        ' document without an emission date cannot pass through this selector.
        Return Data_Nota.Data_Emissao.Value
    End Function

    Private Shared Function ToContasDetalhes(Item As Object) As View_Financeiro_Contas_Detalhes
        Return Item
    End Function

    Private Shared Function GetCobrancaCity(Item As View_Financeiro_Contas_Detalhes) As String
        ' Selector for the customer's billing city on a financial account detail row.
        Return Item.Cidade_Cli_For_Cob
    End Function

    Private Sub HideDescontoAcrescimoPanels()
        ' The derived-screen hook runs first, while the panels are still shown. Then each open
        ' panel is hidden and its field cleared.
        Depois_Calcula_Acrescimo_Desconto()
        If _UC_Desconto IsNot Nothing Then
            Ocultar_Tela(_UC_Desconto, 300, 0, True, AddressOf FocusSearchAfterHideDesconto, False, Nothing)
            ' _UC_Desconto is declared WithEvents (its Handles clause below), so setting it to
            ' Nothing detaches Calcula_Desconto_Acrescimo from the hidden panel. The hide callback
            ' does not read the field.
            _UC_Desconto = Nothing
        End If
        If _UC_Acrescimo IsNot Nothing Then
            Ocultar_Tela(_UC_Acrescimo, 300, 0, True, AddressOf FocusSearchAfterHideAcrescimo, False, Nothing)
            ' Same clearing for the surcharge panel. Each panel that was open gets its own hide
            ' call with a callback that returns focus to the product search.
            _UC_Acrescimo = Nothing
        End If
    End Sub

    Private Sub FocusSearchAfterHideDesconto()
        _UC_Movimento_Prod_Serv_Cabecalho.Busca_ProdServ.Focus()
    End Sub

    Private Sub FocusSearchAfterHideAcrescimo()
        _UC_Movimento_Prod_Serv_Cabecalho.Busca_ProdServ.Focus()
    End Sub

    Private Shared Function ToMovimentoItemSaida(Mov As Object) As Movimento_Item_Saida
        Return Mov
    End Function

    Private Shared Function GetProdServOrder(Mov As Movimento_Item_Saida) As Integer
        ' Key of the item's product or service, matched against Prod_Serv.Ordem by
        ' GetProdServSortOrder when the two sides are joined.
        Return Mov.Linha_Banco_Dados.Ordem_Prod_Serv
    End Function

    Private Shared Function GetProdServSortOrder(Prod_Serv As Prod_Serv) As Integer
        Return Prod_Serv.Ordem
    End Function

    ''' <summary>
    ''' Takes both join sides, in the shape of a LINQ Join result selector, and returns only the
    ''' product's currency Ordem. Mov is not read.
    ''' </summary>
    Private Shared Function GetProdServCurrencyOrder(Mov As Movimento_Item_Saida, Prod_Serv As Prod_Serv) As Integer
        Return Prod_Serv.Ordem_Moeda
    End Function

    Private Sub MoveFocusForward()
        Mover_Foco_Proximo()
    End Sub

    ''' <summary>
    ''' Empty target for places that require a callback but have nothing to do afterwards.
    ''' </summary>
    Private Shared Sub DoNothing()
    End Sub

    Private Shared Function IsNotProdServType(P As Movimento_Item) As Boolean
        ' Matches an item whose Tipo differs from the code Ler_Codigo gives for Servico, so every
        ' kind other than a service passes the test.
        Return P.Linha_Banco_Dados.Tipo <> Ler_Codigo(Enumerador.Tipos_Prod_Serv.Servico)
    End Function

    Private Sub ShowDeliveryCancelledMessage()
        ' The dialog and the log carry the same text. The log call runs right after the dialog
        ' call.
        Exibir_Dialogo("Atenção", "A entrega de itens foi cancelada.", Retorna_Objeto_Foco_Aba_Atual(), False, Nothing)
        Grava_Log_V2(Acao_INTERMEDIARIO.Entrega_Itens, "A entrega de itens foi cancelada.", True, True)
    End Sub

    Private Sub SelectAndLogDeliveryCompleted(Ordem_Novo_Movimento As Integer)
        ' The new movement is loaded on the screen first, and only then is the completed delivery
        ' logged.
        Selecionar(Ordem_Novo_Movimento)
        Grava_Log_V2(Acao_INTERMEDIARIO.Entrega_Itens, "Concluiu Entrega de Itens do Pedido de Venda", True, True)
    End Sub

    Private Sub ShowTrocaOperacaoScreen()
        ' The True argument separates this panel from the one Button_Troca_Operacao_Click builds
        ' with only Me.
        Dim Tela_Troca As New UC_Movimento_Troca_Operacao_Saida(Me, True)
        ' The panel is a local, not the WithEvents field _UC_Troca_Operacao, so the Handles clause
        ' on OnTrocaOperacaoConcluida does not cover it and AddHandler wires the same callback.
        AddHandler Tela_Troca.Concluiu_Troca, AddressOf OnTrocaOperacaoConcluida
        Exibir_Tela(Tela_Troca, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
    End Sub

    Private Sub FocusProductSearchOnReturn()
        _UC_Movimento_Prod_Serv_Cabecalho.Busca_ProdServ.Focus()
    End Sub

    Private Sub OnClearItemsDialogConcluded(Dlg As Dialogo, eventos As Dialogo_Concluido_EventArgs)
        ' Only the exact button text "Sim" clears the items; any other answer leaves the list as
        ' it was.
        If Dlg.Botao_Selecionado = "Sim" Then
            If ListBox_Produtos_Comprados.Visibility = Visibility.Visible Then
                ' Selects every row before the item-delete routine runs. With the list hidden
                ' nothing is selected here, and the delete routine runs with whatever selection it
                ' already has.
                ListBox_Produtos_Comprados.SelectAll()
            End If
            B_Apagar_Item_Lista_Click()
        End If
    End Sub

    Private Sub ConfirmUnfinalizeHandler(Argumento As Classe_Movimento.Confirmar_DesefetivacaoEventArgs)
        ' Example: with no complementary text the question reads "Deseja realmente desefetivar
        ' esta " plus Entrada_Saida_Minusculo plus "?".
        Dim Mensagem As String = "Deseja realmente desefetivar esta " & Controlador_Movimento.Entrada_Saida_Minusculo & "?"
        ' A complement that is Nothing or only spaces is ignored. Otherwise it goes on its own
        ' line above the question, joined by vbCrLf.
        If Argumento.Mensagem_Complementar IsNot Nothing AndAlso Argumento.Mensagem_Complementar.Trim().Length > 0 Then
            Mensagem = Argumento.Mensagem_Complementar & vbCrLf & Mensagem
        End If

        ' "Não" is the default button and focus returns to B_Gravar. Only the exact answer "Não"
        ' sets Cancelar; any other returned text leaves Cancelar untouched.
        Dim Resposta As String = Dialogo_Modal.Mostrar("Atenção", Mensagem, B_Gravar, {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Medio)
        If Resposta = "Não" Then
            Argumento.Cancelar = True
        End If
    End Sub

    Private Sub MoveToNextControl()
        Mover_Foco_Proximo()
    End Sub

    Private Sub FocusCurrentTabObject()
        Retorna_Objeto_Foco_Aba_Atual().Focus()
    End Sub

    Private Sub OnTransformaOrcamentoSelected(Operacao As Operacoes)
        ' A Nothing operation means no operation was chosen, so the conversion is not attempted.
        If Operacao Is Nothing Then
            Exit Sub
        End If
        ' Turns the quotation into a sale with the chosen operation.
        Executa_Transforma_Orcamento_Saida(Operacao)
    End Sub

    Private Sub FocusCurrentTabAfterTransforma()
        Retorna_Objeto_Foco_Aba_Atual().Focus()
    End Sub

    Private Sub OnMantemOrcamentoCriaVendaSelected(Operacao As Operacoes)
        ' Same guard as OnTransformaOrcamentoSelected, for the flow that keeps the quotation and
        ' creates a separate sale.
        If Operacao Is Nothing Then
            Exit Sub
        End If
        Executa_Mantem_Orcamento_Cria_Venda(Operacao)
    End Sub

    Private Sub FocusCurrentTabAfterMantem()
        Retorna_Objeto_Foco_Aba_Atual().Focus()
    End Sub

    Private Sub FocusCurrentTabAfterCriaVenda()
        Retorna_Objeto_Foco_Aba_Atual().Focus()
    End Sub

    Private Sub QueryNFeReceiptAuthorization()
        ' Asks for the authorisation receipt of the NF-e. QuerySecondNFeReceiptAuthorization makes
        ' the same call for the NFC-e.
        Controlador_Movimento.Controlador_Movimento_NFe.Consultar_Recibo_Autorizacao(Enumerador.Movimento.Identificacao_Documento.NFe)
    End Sub

    Private Sub FindNFeByIdentification()
        ' Looks up the NF-e through the fiscal documents' event controller.
        Controlador_Movimento.Controlador_Documentos_Fiscais.Controlador_NFe_Eventos.Encontra_NFe(Enumerador.Movimento.Identificacao_Documento.NFe)
    End Sub

    Private Sub FindNFeByIdentificationAgain()
        ' Same call as FindNFeByIdentification; it exists as a separate delegate target.
        Controlador_Movimento.Controlador_Documentos_Fiscais.Controlador_NFe_Eventos.Encontra_NFe(Enumerador.Movimento.Identificacao_Documento.NFe)
    End Sub

    Private Sub FocusCurrentTabAfterNFeFind()
        Retorna_Objeto_Foco_Aba_Atual().Focus()
    End Sub

    Private Sub FocusCurrentTabAfterNFeQuery()
        Retorna_Objeto_Foco_Aba_Atual().Focus()
    End Sub

    Private Sub QuerySecondNFeReceiptAuthorization()
        ' NFC-e counterpart of QueryNFeReceiptAuthorization.
        Controlador_Movimento.Controlador_Movimento_NFe.Consultar_Recibo_Autorizacao(Enumerador.Movimento.Identificacao_Documento.NFCe)
    End Sub

    Private Sub FindSecondNFeDocument()
        ' NFC-e counterpart of FindNFeByIdentification.
        Controlador_Movimento.Controlador_Documentos_Fiscais.Controlador_NFe_Eventos.Encontra_NFe(Enumerador.Movimento.Identificacao_Documento.NFCe)
    End Sub

    Private Sub MoveFocusNextTraversal()
        ' WPF moves keyboard focus from this element to the next one in tab order.
        Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
    End Sub

    Private Function IsLayoutGravarOrder(F As Layout_Impressao) As Boolean
        ' Predicate picking the layout whose Ordem is the fixed layout configured for saving.
        Return F.Ordem = Controlador_Movimento_Tela_Saida.Configuracoes_Movimento.ORDEM_LAYOUT_FIXO_GRAVAR
    End Function

    Private Function IsLayoutReceberOrder(F As Layout_Impressao) As Boolean
        ' Predicate picking the fixed layout configured for receiving.
        Return F.Ordem = Controlador_Movimento_Tela_Saida.Configuracoes_Movimento.ORDEM_LAYOUT_FIXO_RECEBER
    End Function

    Private Sub RunAsyncFocusCurrentTab(Args As Chamadas_Assincronas_Args)
        ' Invoke runs FocusCurrentTabAsync at once on the calling thread. Args is not read.
        Dim Retorno As New UiCallback(AddressOf FocusCurrentTabAsync)
        Retorno.Invoke()
    End Sub

    Private Sub FocusCurrentTabAsync()
        Retorna_Objeto_Foco_Aba_Atual().Focus()
    End Sub

    Private Shared Function ToMovimentoItemFromProdServ(Prod_Serv As Object) As Movimento_Item
        Return Prod_Serv
    End Function

    Private Shared Function GetLinhaBancoDados(Prod_Serv As Movimento_Item) As View_Movimento_Prod_Serv
        ' Selector returning the item's database view row.
        Return Prod_Serv.Linha_Banco_Dados
    End Function

    Private Shared Function ToMovimentoItemFromItem(Item As Object) As Movimento_Item
        Return Item
    End Function

    Private Shared Function GetItemPriceTableOrder(Item As Movimento_Item) As Integer
        ' Same key as GetPriceTableOrder2, kept as its own delegate target.
        Return Item.Linha_Banco_Dados.Ordem_Tabela_Preco
    End Function

    Private Shared Function ToMovimentoItemCandidate(Item As Object) As Movimento_Item
        Return Item
    End Function

    Private Shared Function GetItemPriceTableIndex(Item As Movimento_Item) As Integer
        Return Item.Linha_Banco_Dados.Ordem_Tabela_Preco
    End Function

    Private Sub ClearInicialAfterRecebimento(Controlador_Movimento As Classe_Movimento_Saida_Tela_Saida)
        ' The parameter shadows the screen's Controlador_Movimento, so every read of that name in
        ' this method uses the argument.
        If Controlador_Movimento.Configuracoes_Movimento.LIMPAR_APOS_RECEBIMENTO AndAlso Me.UC_Movimento_Inicio IsNot Nothing Then
            With _UC_Movimento_Inicio
                ' Next focus goes to the start screen's "new" button only while that button is
                ' enabled; otherwise Proximo_Foco is left as it was.
                If .B_Nova.IsEnabled Then
                    .Proximo_Foco = .B_Nova
                End If
            End With
        End If
    End Sub

    Private Sub OnTrocaOperacaoClick(sender As Object, e As RoutedEventArgs) Handles Button_Troca_Operacao.Click
        ' These handlers drop sender and args and forward to the parameterless routines. Several
        ' of those routines are also run by the ITela_Movimento actions further down, so a button
        ' and its interface action go through the same checks.
        Button_Troca_Operacao_Click()
    End Sub

    Private Sub OnTrocaCliForClick(sender As Object, e As RoutedEventArgs) Handles Button_Troca_Cli_For.Click
        Button_Troca_Cli_For_Click()
    End Sub

    Private Sub OnApagarItemClick(sender As Object, e As RoutedEventArgs) Handles B_Apagar_Item_Lista.Click
        B_Apagar_Item_Lista_Click()
    End Sub

    Private Sub OnApagarTodosItensClick(sender As Object, e As RoutedEventArgs) Handles B_Apagar_Todos_Item_Lista.Click
        B_Apagar_Todos_Item_Lista_Click()
    End Sub

    Private Sub OnGravarMouseUp(sender As Object, e As RoutedEventArgs) Handles B_Gravar.Click
        B_Gravar_MouseUp()
    End Sub

    Private Sub OnReceberMouseUp(sender As Object, e As RoutedEventArgs) Handles B_Receber.Click
        B_Receber_MouseUp()
    End Sub

    Private Sub OnEstoqueMouseUp(sender As Object, e As RoutedEventArgs) Handles B_Estoque.Click
        B_Estoque_MouseUp()
    End Sub

    Private Sub OnLimparMouseUp(sender As Object, e As RoutedEventArgs) Handles B_Limpar.Click
        B_Limpar_MouseUp()
    End Sub

    Private Sub OnBuscarMouseUp(sender As Object, e As RoutedEventArgs) Handles B_Buscar.Click
        B_Buscar_MouseUp()
    End Sub

    Private Sub OnImprimirBoletoLaserMouseUp(sender As Object, e As MouseButtonEventArgs) Handles Imprimir_Boleto_Laser.MouseUp
        Imprimir_Boleto_Laser_MouseUp()
    End Sub

    Private Sub OnTicketMouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ticket.MouseUp
        B_Ticket_MouseUp()
    End Sub

    Private Sub OnCarneCodigoBarrasMouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Carne_Com_Codigo_Barras.MouseUp
        B_Carne_Com_Codigo_Barras_MouseUp()
    End Sub

    Private Sub OnCarneCustomizadoMouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Carne_Customizado.MouseUp
        B_Carne_Customizado_MouseUp()
    End Sub

    Private Sub OnImprimirFaturasMouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Imprimir_Faturas.MouseUp
        B_Imprimir_Faturas_MouseUp()
    End Sub

    Private Sub OnFolhaDespachoMouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Folha_Despacho.MouseUp
        B_Folha_Despacho_MouseUP()
    End Sub

    Private Sub OnBoletoEmailMouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Boleto_Email.MouseUp
        B_Boleto_Email_MouseUp()
    End Sub

    Private Sub OnEmailMouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Email.MouseUp
        B_Email_MouseUp()
    End Sub

    Private Sub OnTicketPdfEmailMouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ticket_PDF_Email.MouseUp
        B_Ticket_PDF_Email_MouseUp()
    End Sub

    ''' <summary>
    ''' The handler omits the event parameters, which VB's relaxed delegate conversion allows for a
    ''' Handles clause.
    ''' </summary>
    Private Sub OnNFeMouseUp() Handles B_NFe.MouseUp
        B_NFe_MouseUp()
    End Sub

    Private Sub OnTotaisMouseUp() Handles B_Totais.MouseUp
        B_Totais_MouseUp()
    End Sub

    Private Sub OnObsFiscaisMouseUp() Handles Obs_Fiscais.MouseUp
        Obs_Ficais_MouseUp()
    End Sub

    Private Sub OnEnderecoEntregaMouseUp() Handles Endereco_Entrega.MouseUp
        Chamar_UC_Endereco_Entrega()
    End Sub

    Private Sub OnTrocaSimplificadaMouseUp() Handles Troca_Simplificada.MouseUp
        Chamar_UC_Troca_Simplificada()
    End Sub

    Private Sub Obs_Ficais_MouseUp()
        ' The panel gets the sale controller itself, so what it edits lands on the current sale.
        ' The panel is opened, then the opening is logged.
        Dim UC_Observacao As New UC_Movimento_Obs_Fiscais(Controlador_Movimento)
        Exibir_Tela(UC_Observacao, Tela_Raiz, Tela_Em_Si, True)
        Grava_Log_V2(Acao_INTERMEDIARIO.Tela, "Abriu Observações Fiscais", True, True)
    End Sub

    Private Sub B_Totais_MouseUp()
        ' A new totals panel replaces the one kept in _UC_Totais on each click.
        _UC_Totais = New UC_Movimento_Totais(Me)
        ' Called with only the element and the two grids, so the remaining display options take
        ' their defaults.
        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(_UC_Totais, Me.Tela_Raiz, Me.Tela_Em_Si)
        Grava_Log_V2(Acao_INTERMEDIARIO.Tela, "Abriu Tela de Totais", True, True)
    End Sub

    ''' <summary>
    ''' Sends the CF-e SAT the way Enviar_NFCe sends the NFC-e: the sale must be saved, not yet
    ''' synchronised while offline, with valid items and no SAT receipt holding an access key.
    ''' </summary>
    Private Sub B_SAT_MouseUp() Handles B_SAT.MouseUp
        ' Ordem 0 marks a sale that was never saved.
        If Controlador_Movimento.Linha.Ordem = 0 Then
            Exibir_Dialogo("Atenção", "Encontre ou grave uma " & Controlador_Movimento.Entrada_Saida & ".", Retorna_Objeto_Foco_Aba_Atual)
            Exit Sub
        ElseIf S9_Ambiente.Ambiente.Banco_Dados.Base_OffLine AndAlso Not Controlador_Movimento.Linha.Alteracoes_Offline Then
            Exibir_Dialogo("Atenção", "Essa " & Controlador_Movimento.Entrada_Saida & " já foi sincronizada para a base online, não será possível enviar o SAT.", Retorna_Objeto_Foco_Aba_Atual)
            Exit Sub
        End If

        Try
            ' Called inside Try, so a permission refusal raised as an exception ends in the dialog
            ' of the Catch.
            Verificar_Permissao_Enviar_SAT()

            ' A non-empty error collection lists the wrong items in the error panel and stops the
            ' send before any SAT screen opens.
            Dim Erros_Validacao = Controlador_Movimento.Controlador_Itens.Validar_Itens
            If Not Erros_Validacao Is Nothing AndAlso Erros_Validacao.Count > 0 Then
                S9_Telas.UC_Movimento_Erro_Item_Nao_Importado.Exibir(Erros_Validacao, Tela_Raiz, Tela_Em_Si, "Itens incorretos", Retorna_Objeto_Foco_Aba_Atual)
                Exit Sub
            End If

            ' Leaves when the SAT check says the sale is already authorised.
            If Modulo_Movimento_Saida.SAT_Autorizado(Me, Controlador_Movimento) Then Exit Sub

            ' The SAT screen opens over this screen unless the shortcut screen is a child of
            ' Tela_Raiz; then its own grids are used.
            Dim Container_Raiz As System.Windows.Controls.Grid = Tela_Raiz
            Dim Container_Em_Si As System.Windows.Controls.Grid = Tela_Em_Si
            If Tela_Atalho IsNot Nothing AndAlso Tela_Raiz.Children.Contains(Tela_Atalho) Then
                Container_Raiz = Tela_Atalho.Tela_Raiz
                Container_Em_Si = Tela_Atalho.Tela_Em_Si
            End If
            Dim Movimento_SAT As Tela_Enviar_SAT = Instancia_Tela_Enviar_SAT(Container_Raiz, Container_Em_Si)
            Movimento_SAT.Controlador = Controlador_Movimento.Controlador_Movimento_SAT
            ' Enviar_CFe is passed as the display callback, so the send starts from the shown
            ' screen rather than before it appears.
            Exibir_Tela(Movimento_SAT, Container_Raiz, Container_Em_Si, CallBack:=AddressOf Movimento_SAT.Enviar_CFe)
        Catch ex As Exception
            ' Any exception from the permission check, the validation or the screen set-up ends
            ' here, shown with its own message.
            Exibir_Dialogo("Atenção", ex.Message, Retorna_Objeto_Foco_Aba_Atual)
        End Try
    End Sub

    ''' <summary>The interface's CF-e SAT sending is the SAT button's.</summary>
    Public Sub Chamar_Enviar_SAT() Implements ITela_Movimento.Enviar_SAT
        B_SAT_MouseUp()
    End Sub

    ''' <summary>
    ''' The SAT menu's extract and e-mail entries open the sale's SAT screen, as B_SAT does, and run
    ''' that screen's own extract printing and e-mail sending, with its checks (the sale screens'
    ''' shared routine).
    ''' </summary>
    Private Sub B_SAT_Danfe_MouseUp() Handles B_SAT_Danfe.MouseUp
        ' The null-conditional call skips printing when Exibir_Tela_SAT returns Nothing.
        Modulo_Movimento_Saida.Exibir_Tela_SAT(Me, Controlador_Movimento, AddressOf Instancia_Tela_Enviar_SAT)?.Imprimir_Danfe()
    End Sub

    Private Sub B_SAT_Email_MouseUp() Handles B_SAT_Email.MouseUp
        ' Same pattern as the extract: no e-mail step when no SAT screen came back.
        Modulo_Movimento_Saida.Exibir_Tela_SAT(Me, Controlador_Movimento, AddressOf Instancia_Tela_Enviar_SAT)?.B_Email_Click()
    End Sub

    Private Sub _UC_Desconto_Acrescimo_Calcula_Desconto(ByVal Novo_Desconto As S9_Classes.Classe_Novos_Descontos_Acrescimos_Movimento) _
     Handles _UC_Desconto.Calcula_Desconto_Acrescimo, _UC_Acrescimo.Calcula_Desconto_Acrescimo
        ' Both the discount and the surcharge panels raise the same event, and both reach this
        ' single confirmation routine.
        Confirmar_Calculo_Desconto_Acrescimo(Novo_Desconto)
    End Sub

    ''' <summary>
    ''' A sale only spreads and applies the discount or surcharge (cost recalculation is for
    ''' entries). HideDescontoAcrescimoPanels then runs Depois_Calcula_Acrescimo_Desconto and
    ''' hides the panels.
    ''' </summary>
    Private Sub Confirmar_Calculo_Desconto_Acrescimo(ByVal Novo_Desconto As S9_Classes.Classe_Novos_Descontos_Acrescimos_Movimento)
        ' The derived-screen hook runs before any value is spread, so an override sees the sale as
        ' it was.
        Call Antes_Calcula_Acrescimo_Desconto()

        'Rateia os valores de desconto / acréscimo com base no escolhido
        _Controlador_Movimento.Linha.Detalhe_Descontos_Sobre_Itens.Rateia_Descontos_Acrescimos_Valor_Com_Novo_Documento(Novo_Desconto)

        'Somente quando desconto / acréscimo sobre itens
        If S9_Funcoes.Funcoes.Verifica_Lista_Limpa(_Controlador_Movimento.Linha.Detalhe_Descontos_Sobre_Itens) Then
            ' Commission percentages as stored for the item-discount line, read before any
            ' recalculation.
            Dim Perc_Comissao_Desconto_Banco = _Controlador_Movimento.Controlador_Desconto_Itens.Linha.Linha_Banco_Dados.Percentual_Desconto_Comissao
            Dim Perc_Comissao_Acrescimo_Banco = _Controlador_Movimento.Controlador_Desconto_Itens.Linha.Linha_Banco_Dados.Percentual_Acrescimo_Comissao

            'Verifica necessidade de recalcular comissão
            Dim Perc_Comissao_Desconto = _Controlador_Movimento.Recalcula_Comissao(Perc_Comissao_Desconto_Banco, Novo_Desconto.Desconto_Porc_Novo > Novo_Desconto.Desconto_Porc_Antigo)
            Dim Perc_Comissao_Acrescimo = _Controlador_Movimento.Recalcula_Comissao(Perc_Comissao_Acrescimo_Banco, Novo_Desconto.Acrescimo_Porc_Novo < Novo_Desconto.Acrescimo_Porc_Antigo)

            ' The recalculated percentages only act as a trigger. When either differs from the
            ' stored one, the stored fields get the line's own percentages and the line is marked
            ' unverified.
            If Perc_Comissao_Desconto_Banco <> Perc_Comissao_Desconto Or Perc_Comissao_Acrescimo_Banco <> Perc_Comissao_Acrescimo Then
                'Mantém percentual padrão, irá permitir checagem manual pelo usuário
                _Controlador_Movimento.Controlador_Desconto_Itens.Linha.Linha_Banco_Dados.Percentual_Desconto_Comissao = _Controlador_Movimento.Controlador_Desconto_Itens.Linha.Percentual_Desconto_Comissao
                _Controlador_Movimento.Controlador_Desconto_Itens.Linha.Linha_Banco_Dados.Percentual_Acrescimo_Comissao = _Controlador_Movimento.Controlador_Desconto_Itens.Linha.Percentual_Acrescimo_Comissao
                ' Verificada False leaves the commission change to be checked by hand.
                _Controlador_Movimento.Controlador_Desconto_Itens.Linha.Verificada = False
            End If
        End If

        'Nota de saída apenas aplica desconto
        _Controlador_Movimento.Aplica_Desconto()

        ' Runs Depois_Calcula_Acrescimo_Desconto and closes whichever panels are open, in that
        ' order.
        HideDescontoAcrescimoPanels()
    End Sub

    ''' <summary>
    ''' Hook for derived screens, empty by default. It runs before the discount or surcharge is
    ''' spread.
    ''' </summary>
    Protected Overridable Sub Antes_Calcula_Acrescimo_Desconto()
    End Sub

    ''' <summary>
    ''' Hook for derived screens, empty by default. It runs once the discount or surcharge is
    ''' applied, before the panels are hidden.
    ''' </summary>
    Protected Overridable Sub Depois_Calcula_Acrescimo_Desconto()
    End Sub

    Private Sub Observacoes_Carne_Confirmou() Handles _UC_Observacoes_Carne.Confirmou
        ' Layout type code for the booklet search. It is captured by the filter lambda below.
        Dim tipo_Layout As String = Ex_Enumeradores.Ler_Codigo(Enumerador.Layout_Configuravel.Enum_Tipos_Layout.Carne_PIMACO)

        ' The search lists only booklet layouts, shows Nome, Ordem and Formato_Layout, and returns
        ' focus to the first observation box. The chosen layout arrives through
        ' Selecionou_Entidade.
        Dim Busca = New S9_Utilitarios_Dados.Tela_Busca_Basicos(Of Layout_Impressao, Layout_Impressao)(Tela_Raiz, Tela_Em_Si, "Layouts de Carnês - Busca",
                                                                                  Me._UC_Observacoes_Carne.Text_Observacao_1, Nothing, "", Nothing,
                                                                                  Function(F) F.Tipo_Layout = tipo_Layout,
                                                                                  {"Nome", "Ordem", "Formato_Layout"}, "", {"Nome"}, Nothing,
                                                                                  New Thickness(300, 150, 300, 150), Nothing, False, False, Nothing, Nothing,
                                                                                  Ambiente.Estilo_Borda_Fundo_Modulos.Padrao, 0, True, True, True, "", Nothing,
                                                                                  S9DbContext.Modelo_Base.Padrao, Nothing)

        ' Wires the chosen layout into Busca_Basico_Carne_Selecionou_Entidade, which prints the
        ' booklet.
        AddHandler Busca.Selecionou_Entidade, AddressOf Busca_Basico_Carne_Selecionou_Entidade
    End Sub

    Private Sub Busca_Basico_Carne_Selecionou_Entidade(Entidades_Selecionadas As List(Of Layout_Impressao))
        ' Nothing or an empty list prints nothing. Only the first selected layout is used.
        If Entidades_Selecionadas Is Nothing Then Exit Sub
        Dim Linha As Layout_Impressao = Entidades_Selecionadas.FirstOrDefault
        ' A Formato_Layout of "M" sends the booklet in matrix mode; any other value does not.
        If Not Linha Is Nothing Then Impressao_Carne_Customizada(Linha.Ordem, Linha.Formato_Layout = "M")
    End Sub

    Private Sub Impressao_Carne_Customizada(Ordem_Layout As Int32, Optional Carne_Matricial As Boolean = False)
        ' One copy per account of the booklet kinds the sale's settlement made, on the computer's default booklet printer.
        Dim Tipos_Conta As List(Of String) = Classe_Financeiro_Contas_Filtros_v2.Codigos_Carne()
        ' Printing runs behind a wait indicator on the computer's default booklet printer. The
        ' report is filtered by the sale's Ordem and the layout passed in.
        Modulo_Movimento_Saida.Imprimir_Com_Espera(Me, S9_Ambiente.Ambiente.Computador_Atual.Impressora_Padrao_Carnes,
                                                   Sub(Impressora) Modulo_Relatorios.Imprimir_Relatorio_Paginado_v2(Tipos_Relatorio.Tipo_Movimento_Financeiro,
                                                                                                                          Impressora, "", Ordem_Layout,
                                                                                                                          False, True, Carne_Matricial, Ordem_Movimento:=Controlador_Movimento.Linha.Ordem,
                                                                                                                          Tipos_Conta:=Tipos_Conta),
                                                   Sub(ex) ShowNoCarneSelectedDialog())
    End Sub

    ''' <summary>
    ''' Nothing leaves the current operation unchanged and writes no log. The log is written
    ''' before the swap, so it reads the previous operation's name.
    ''' </summary>
    Private Sub OnTrocaOperacaoConcluida(Operacao As Operacoes) Handles _UC_Troca_Operacao.Concluiu_Troca
        ' Nothing comes back when no operation was chosen.
        If Operacao Is Nothing Then Exit Sub

        Grava_Log_V2(Acao_INTERMEDIARIO.Tela, $"Usada rotina Troca Operação. Operação trocada para: {Operacao.Nome} Operação anterior: {Controlador_Movimento.Controlador_Operacoes.Linha.Nome}", True, True)

        Try
            ' The operation is swapped first and the financial tab is prepared from it. If
            ' Troca_Operacao throws, the tab is not prepared.
            Controlador_Movimento.Troca_Operacao(Operacao)
            Prepara_Aba_Financeiro()
            ' The flag is set only after every step above succeeds.
            Controlador_Movimento.Trocou_Operacao = True
        Catch ex As Exception
            ' The error dialog returns focus to the product search, or to the shortcut screen's
            ' back button when that screen is open.
            Exibir_Dialogo("Atenção", ex.Message, If(Not Tela_Atalho_Troca_Aberta, _UC_Movimento_Prod_Serv_Cabecalho.Busca_ProdServ, _Tela_Atalhos_Troca.B_Voltar))
        End Try
    End Sub

#Region "Buttons whose routines the sale screens share"

    Private Sub B_Desconto_MouseUp() Handles B_Desconto.MouseUp
        Chamar_Tela_Descontos()
    End Sub

    ''' <summary>
    ''' The discount panel needs items and no surcharge; in fiscal mode a sale takes one discount or
    ''' surcharge only. An effected sale still shows the panel, with new entries disabled.
    ''' </summary>
    Public Sub Chamar_Tela_Descontos()
        ' Every refusal below returns focus to the product search.
        Dim Foco = _UC_Movimento_Prod_Serv_Cabecalho.Busca_ProdServ
        ' With no items left after deletions there is nothing to discount.
        If Controlador_Movimento.Controlador_Itens.Lista_Sem_Excluidos.Count = 0 Then
            Exibir_Dialogo("Atenção", "Nenhum produto ou serviço foi lançado ainda.", Foco, False, Nothing)
            Exit Sub
        End If
        ' Any surcharge already on the sale refuses the discount panel, whatever the fiscal mode.
        If Controlador_Movimento.Linha.Acrescimo_Valor_Somado > 0 Then
            Exibir_Dialogo("Atenção", "Já foi lançado desconto nesta " & Controlador_Movimento.Entrada_Saida_Minusculo & " e não será possível lançar um acréscimo", Foco, False, Nothing)
            Exit Sub
        End If
        ' In fiscal mode any existing discount also refuses. Example: fiscal mode with a discount
        ' of 5 already summed is refused here; outside fiscal mode the same sale passes and the
        ' panel opens.
        If (Controlador_Movimento.Linha.Desconto_Valor_Somado > 0 Or Controlador_Movimento.Linha.Acrescimo_Valor_Somado > 0) And S9_Ambiente.Ambiente.Fiscal.Geral.Executando_Fiscal Then
            Exibir_Dialogo("Atenção", "Já foi lançado desconto nesta " & Controlador_Movimento.Entrada_Saida_Minusculo & " e não será possível lançar novamente.", Foco, False, Nothing)
            Exit Sub
        End If

        ' Stored in the WithEvents field, so the panel's Calcula_Desconto_Acrescimo reaches
        ' Confirmar_Calculo_Desconto_Acrescimo.
        _UC_Desconto = Modulo_Movimento_Saida.Instanciar_Tela_Descontos(Me, Controlador_Movimento)
        Exibir_Tela(_UC_Desconto, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
        ' Set after the panel is shown: effecting either stock or financial disables new entries.
        _UC_Desconto.Grid_Novos.IsEnabled = Not (Controlador_Movimento.Linha.Efetivado_Estoque Or Controlador_Movimento.Linha.Efetivado_Financeiro)
        Grava_Log_V2(Acao_INTERMEDIARIO.Operacionais, "Abriu Tela de Descontos", True, True)
    End Sub

    Private Sub B_Despesas_Acessorias_MouseUp() Handles B_Despesas_Acessorias.MouseUp
        Chamar_Tela_Despesas_Acessorias()
    End Sub

    Private Sub Chamar_Tela_Despesas_Acessorias()
        ' The new screen replaces the one in _Tela_Despesas_Acessorias and gets the product search
        ' as the element to return focus to.
        _Tela_Despesas_Acessorias = New Tela_Movimento_Despesas_Acessorias(_UC_Movimento_Prod_Serv_Cabecalho.Busca_ProdServ, Me)
        Exibir_Tela(_Tela_Despesas_Acessorias, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
        Grava_Log_V2(Acao_INTERMEDIARIO.Tela, "Abriu tela de Despesas Acessórias", True, True)
    End Sub

    ''' <summary>
    ''' The button only sets the date; saving is not resumed on confirmation.
    ''' </summary>
    Private Sub B_Data_Acerto_Emprestimo_MouseUp() Handles Data_Acerto_Emprestimo.MouseUp
        ' The date screen gets this screen and the product search for focus. Nothing here waits
        ' for its answer.
        Exibir_Tela(New Tela_Informar_Data_Acerto_Emprestimo(Me, _UC_Movimento_Prod_Serv_Cabecalho.Busca_ProdServ), Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
        Grava_Log_V2(Acao_INTERMEDIARIO.Tela, "Abriu Data de Acerto do Empréstimo ", True, True)
    End Sub

    Private Sub B_Informacoes_Exportacao_MouseUp() Handles Informacoes_Exportacao.MouseUp
        ' Export information belongs to a saved sale only.
        If Controlador_Movimento.Linha_Nova Then
            Exibir_Dialogo("Atenção", "Encontre ou grave uma " & Controlador_Movimento.Entrada_Saida_Minusculo & ".", Retorna_Objeto_Foco_Aba_Atual)
            Exit Sub
        End If
        Exibir_Tela(New Tela_Informacoes_Exportacao(Controlador_Movimento), Tela_Raiz, Tela_Em_Si, True)
        ' Logged through the overload without the two Boolean arguments used by most other log
        ' calls here.
        Grava_Log_V2(Acao_INTERMEDIARIO.Movimento, "Abriu Informações de Importação")
    End Sub

    ''' <summary>
    ''' NFS-e data belong to a saved sale of services only, with no item removed since it was
    ''' loaded; the data are linked to the sale by its Ordem.
    ''' </summary>
    Private Sub B_Informacao_NFSe_MouseUp() Handles Informacao_NFSe.MouseUp
        If Controlador_Movimento.Linha_Nova Then
            Exibir_Dialogo("Atenção", "Encontre ou grave uma " + Controlador_Movimento.Entrada_Saida + ".", Retorna_Objeto_Foco_Aba_Atual, False, Nothing)
            Exit Sub
        End If
        ' Example: 3 items loaded and 1 deleted gives 2 against 3, so the user must save first.
        If Controlador_Movimento.Controlador_Itens.Qtde_Original_Itens <> Controlador_Movimento.Controlador_Itens.Lista_Sem_Excluidos.Count Then
            Exibir_Dialogo("Atenção", "Existe produtos/serviços removidos recentemente, grave a " + Controlador_Movimento.Entrada_Saida + " para poder continuar.", Retorna_Objeto_Foco_Aba_Atual, False, Nothing)
            Exit Sub
        End If
        Dim Servico As String = Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Tipos_Prod_Serv.Servico)
        ' Any item whose Tipo is not the service code refuses the NFS-e data.
        If Controlador_Movimento.Controlador_Itens.Lista_Sem_Excluidos_Tipo.Where(Function(P) P.Linha_Banco_Dados.Tipo <> Servico).Count > 0 Then
            Exibir_Dialogo("Atenção", "Os dados da NFSe devem ser cadastrados em " + Controlador_Movimento.Entrada_Saida_Minusculo_Plural + " somente com serviços.", Retorna_Objeto_Foco_Aba_Atual, False, Nothing)
            Exit Sub
        End If

        _Tela_Dados_NFSe = New Tela_Movimento_Dados_NFSe(Controlador_Movimento, _UC_Movimento_Prod_Serv_Cabecalho.Busca_ProdServ)
        ' Both the NFS-e line and its controller are tied to the sale's Ordem before the screen is
        ' shown.
        _Tela_Dados_NFSe.Controlador_Movimento.Controlador_Dados_NFSe.Linha.Ordem_Movimento = Controlador_Movimento.Linha.Ordem
        _Tela_Dados_NFSe.Controlador_Movimento.Controlador_Dados_NFSe.Ordem_Movimento = Controlador_Movimento.Linha.Ordem
        Exibir_Tela(_Tela_Dados_NFSe, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
        Grava_Log_V2(Acao_INTERMEDIARIO.Tela, "Abriu Tela de NFSe", True, True)
    End Sub

    Private Sub OnCarneCodBarrasMouseUp() Handles Carne_Cod_Barras.MouseUp
        ' A second entry point for the same barcode booklet routine.
        B_Carne_Com_Codigo_Barras_MouseUp()
    End Sub

    ''' <summary>
    ''' Booklets need a saved sale with its financial part effected; the booklet screen opens over
    ''' the shortcut screen when that is in front.
    ''' </summary>
    Public Sub B_Carne_Com_Codigo_Barras_MouseUp()
        If Controlador_Movimento.Linha_Nova Then
            Exibir_Dialogo("Atenção", "Encontre ou grave uma " + Controlador_Movimento.Entrada_Saida_Minusculo + ".", Retorna_Objeto_Foco_Aba_Atual, False, Nothing)
        ElseIf Controlador_Movimento.Linha.Efetivado_Financeiro = False Then
            Exibir_Dialogo("Atenção", "Para usar esta tela precisa efetivar o financeiro.", Retorna_Objeto_Foco_Aba_Atual, False, Nothing)
        ElseIf Permitir_Impressao() Then
            Dim Raiz_Tela As Grid = Tela_Raiz : Dim Pai_Tela = Tela_Em_Si
            ' In a single-line If, every statement after Then, colon-separated, runs only when the
            ' condition holds, so both grids are swapped together.
            If Not Tela_Atalho Is Nothing AndAlso Tela_Raiz.Children.Contains(Tela_Atalho) Then Raiz_Tela = Tela_Atalho.Tela_Raiz : Pai_Tela = Tela_Atalho.Tela_Em_Si
            ' The booklet screen is built from the sale's Sequencia and branch Ordem.
            Dim Tela_Emissao_Carne = New Tela_Emissao_Carne_Codigo_Barras_Saidas(Controlador_Movimento.Linha.Sequencia, Controlador_Movimento.Linha.Ordem_Filial)
            Exibir_Tela(Tela_Emissao_Carne, Raiz_Tela, Pai_Tela, True, 300, 0, True, Nothing, Nothing, True, Nothing)
            ' The log runs every time that screen's search completes, not when the screen opens.
            AddHandler Tela_Emissao_Carne.Controlador.Pesquisa_Concluida, Sub() Grava_Log_V2(Acao_INTERMEDIARIO.Outros, "Imprimiu Carnê com Código de Barras", True, True)
        End If
    End Sub

    ''' <summary>
    ''' When the screen's settings say so, printing stops once stock or financial has been reversed.
    ''' </summary>
    Protected Overridable Function Permitir_Impressao() As Boolean
        ' Example: setting on and Desefetivado_Estoque True shows the dialog and returns False;
        ' with the setting off, a reversed sale may still print.
        If Controlador_Movimento.Configuracoes_Movimento.NAO_PERMITE_IMPRIMIR_APOS_DESEFETIVAR _
            AndAlso (Controlador_Movimento.Linha.Desefetivado_Financeiro OrElse Controlador_Movimento.Linha.Desefetivado_Estoque) Then
            Exibir_Dialogo("Atenção", "Não é permitido imprimir com " & Controlador_Movimento.Entrada_Saida_Minusculo & " desefetivada.", Retorna_Objeto_Foco_Aba_Atual, False, Nothing)
            Return False
        End If
        Return True
    End Function

#End Region

#Region "Members the sale screens share"

    ''' <summary>
    ''' Runs after the customer is swapped: the customer's sale text, then the message set for the
    ''' customer's state. Leaves quietly when there is no customer.
    ''' </summary>
    Protected Overridable Sub Exibir_Mensagens_Cli_For()
        ' A missing controller, customer controller or customer line leaves without any dialog.
        If Controlador_Movimento Is Nothing OrElse Controlador_Movimento.Controlador_Cli_For Is Nothing OrElse Controlador_Movimento.Controlador_Cli_For.Linha Is Nothing Then Exit Sub
        If Controlador_Movimento.Controlador_Cli_For.Linha.Texto_Venda <> "" Then
            Dim _Objeto_Foco As Object = Retorna_Objeto_Foco_Aba_Atual()
            ' While the start screen is visible, focus goes back to its add-customer button
            ' instead of the current tab's object.
            If _UC_Movimento_Inicio IsNot Nothing AndAlso _UC_Movimento_Inicio.IsVisible Then _Objeto_Foco = _UC_Movimento_Inicio.Button_Adicionar_Cli_For
            Dialogo_Modal.Mostrar("Texto de Exibição", Controlador_Movimento.Controlador_Cli_For.Linha.Texto_Venda, _Objeto_Foco)
        End If
        ' The state message is read from the city/state messages of the customer-state kind.
        ' Nothing or an empty string shows no dialog.
        Dim _Mensagem As String = Controlador_Movimento.Pesquisar_Mensagem_Cidade_Estado(Enumerador.Mensagens_Cidade_Estado_Tipo_Exibicao.Clientes_Estado)
        If Not String.IsNullOrEmpty(_Mensagem) Then Dialogo_Modal.Mostrar("Atenção", _Mensagem, Retorna_Objeto_Foco_Aba_Atual())
    End Sub

    ''' <summary>
    ''' The payment panel takes the customer's payment permissions and the rules of the items'
    ''' price tables, as on the other sale screen.
    ''' </summary>
    Protected Sub Validar_Configuracoes_Financeiro_Cli_For()
        ' Thin wrapper so the panel and controller are passed from one place.
        Modulo_Movimento_Saida.Validar_Configuracoes_Financeiro_Cli_For(_UC_Recebimento_Pagamento, Controlador_Movimento)
    End Sub

    Protected Overridable Sub Validar_Configuracoes_Financeiro_Tabela_Preco()
        ' Overridable so a derived screen can replace the price-table rules applied to the payment
        ' panel.
        Modulo_Movimento_Saida.Validar_Configuracoes_Financeiro_Tabela_Preco(_UC_Recebimento_Pagamento, Controlador_Movimento)
    End Sub

    ''' <summary>
    ''' Changes the sale's price table and reprices; when repricing is refused the previous table
    ''' comes back. This layout shows no price-table box to resync.
    ''' </summary>
    Private Async Sub Confirmar_Troca_Tabela_Preco(Ordem_Tabela As Integer)
        ' The payment panel is set up from the rules of the new table before the table changes.
        Validar_Configuracoes_Financeiro_Tabela_Preco()
        ' Kept so the line can go back to it when repricing is refused.
        Dim Tabela_Anterior As Integer = Controlador_Movimento.Linha.Ordem_Tabela_Preco
        ' Whether prices are updated follows the setting that allows changing the table with items
        ' entered.
        Controlador_Movimento.Atualizar_Precos = Controlador_Movimento.Configuracoes_Movimento.ALTERA_TABELA_COM_PRODUTO
        ' The new table is set before the await, so the repricing reads it.
        Controlador_Movimento.Linha.Ordem_Tabela_Preco = Ordem_Tabela
        ' A False result restores the previous table and writes no log. A True result keeps the
        ' new table and logs the swap.
        If Not Await Controlador_Movimento.Atualizar_Precos_Verificando_S9Pay(Controlador_Movimento.Configuracoes_Movimento.PUXA_PRECO_TABELA) Then
            Controlador_Movimento.Linha.Ordem_Tabela_Preco = Tabela_Anterior
        Else
            Grava_Log_V2(Acao_INTERMEDIARIO.Movimento, "Fez a troca Tabela de Precos pela tela de Troca Tabela de Precos")
        End If
    End Sub

    ''' <summary>
    ''' Opens the customer swap as this screen's other swaps do, once the sale is not effected and
    ''' the settings and the moment allow it.
    ''' </summary>
    Public Overridable Sub Trocar_Cliente() Implements ITela_Movimento.Trocar_Cliente
        ' Effecting either stock or financial blocks the swap.
        If Controlador_Movimento.Linha.Efetivado_Estoque OrElse Controlador_Movimento.Linha.Efetivado_Financeiro Then
            Exibir_Dialogo("Atenção", $"Esta {Controlador_Movimento.Entrada_Saida_Minusculo} já foi efetivada e não pode ser alterada.")
            Exit Sub
        End If
        If Not Controlador_Movimento.Configuracoes_Movimento.ALTERAR_CLI_FOR_PADRAO Then
            Exibir_Dialogo("Atenção", $"Essa tela está configurada para não permitir alteração de {Controlador_Movimento.Titulo_Cli_For}.")
            Exit Sub
        End If
        ' The timing rules get B_Gravar as the element to return focus to.
        If Not Validar_Momento_Troca(MovementScreenBase.Tipo_Troca.Cli_For, B_Gravar) Then Exit Sub

        Dim Zen As Grid = Tela_Raiz
        Dim Zen2 As Grid = Tela_Em_Si
        _UC_Troca_Cli_For = New UC_Movimento_Troca_Cliente_Saida(Me, False)
        ' When the swap shortcut screen is in Tela_Raiz, the panel opens over it and is told which
        ' grids host and disable it.
        If _Tela_Atalhos_Troca IsNot Nothing AndAlso Tela_Raiz.Children.Contains(_Tela_Atalhos_Troca) Then
            Zen = _Tela_Atalhos_Troca.Tela_Raiz
            Zen2 = _Tela_Atalhos_Troca.Tela_Em_Si
            _UC_Troca_Cli_For.Container = Zen
            _UC_Troca_Cli_For.Container_Desabilitar = Zen2
        End If
        Exibir_Tela(_UC_Troca_Cli_For, Zen, Zen2)
    End Sub

    ''' <summary>
    ''' The sale screens' rules for a swap, first match wins: locked salespeople, a transfer between
    ''' branches, a price table the customer requires, a table locked once items are in.
    ''' </summary>
    Protected Overridable Function Validar_Momento_Troca(Tipo As MovementScreenBase.Tipo_Troca, Retorno_Foco As Control) As Boolean
        ' Texto_Troca is the enum member's name. For a customer swap its "[Cli_For]" placeholder
        ' becomes "Cliente".
        Dim Texto_Troca = Ex_Enumeradores.Ler_Nome(Tipo)
        If Tipo = MovementScreenBase.Tipo_Troca.Cli_For Then Texto_Troca = Texto_Troca.Replace("[Cli_For]", "Cliente")
        ' The salesperson locks return no focus target (Nothing).
        If Tipo = MovementScreenBase.Tipo_Troca.Vendedor1 AndAlso Controlador_Movimento.Configuracoes_Movimento.ALTERAR_VENDEDOR1_PADRAO = False Then
            Exibir_Dialogo("Atenção", "Essa tela está configurada para não permitir alteração do Vendedor.", Nothing, False, Nothing)
            Return False
        ElseIf Tipo = MovementScreenBase.Tipo_Troca.Vendedor2 AndAlso Controlador_Movimento.Configuracoes_Movimento.ALTERAR_VENDEDOR2_PADRAO = False Then
            Exibir_Dialogo("Atenção", "Essa tela está configurada para não permitir alteração do Vendedor.", Nothing, False, Nothing)
            Return False
        ElseIf Controlador_Movimento.Linha.Tipo_Operacao = Ex_Enumeradores.Ler_Codigo(Enumerador.Operacao_Saida.VENDA_PRODUTO_FATURAMENTO) _
            AndAlso Controlador_Movimento.Linha.NMovimento_Transferencias IsNot Nothing Then
            Exibir_Dialogo("Atenção", "Não é possível trocar " & Texto_Troca & " desta transferência. Favor usar a tela de Transferência entre Filiais.", Retorna_Objeto_Foco_Aba_Atual, False, Nothing)
            Return False
        ElseIf Tipo = MovementScreenBase.Tipo_Troca.Tabela AndAlso Controlador_Movimento.Controlador_Cli_For.Linha.Ordem_Tabelas_Preco <> 0 Then
            Exibir_Dialogo("Atenção", "Tabela obrigatória para esse cliente. Não será possível trocar.", Retorno_Foco, False, Nothing)
            Return False
        ElseIf Tipo = MovementScreenBase.Tipo_Troca.Tabela AndAlso Controlador_Movimento.Configuracoes_Movimento.ALTERA_TABELA_COM_PRODUTO = False _
            AndAlso Controlador_Movimento.Controlador_Itens.Lista_Sem_Excluidos.Count > 0 Then
            Exibir_Dialogo("Atenção", "Essa tela está configurada para não permitir troca de tabela com itens já lançados.", Retorno_Foco, False, Nothing)
            Return False
        End If
        Return True
    End Function

#End Region

#Region "Totals in other price tables and currencies"

    Private Sub B_Total_Outras_Tabelas_MouseUp() Handles B_Total_Outras_Tabelas.MouseUp
        ' Leaves without a message while Tela_Em_Si is disabled.
        If Not Tela_Em_Si.IsEnabled Then Exit Sub
        ' The same setting that governs table swaps also gates viewing totals in other tables.
        If Not Controlador_Movimento.Configuracoes_Movimento.ALTERA_TABELA_COM_PRODUTO Then
            Exibir_Dialogo("Atenção", "Essa tela está configurada para não permitir troca de tabela com itens já lançados.", Retorna_Objeto_Foco_Aba_Atual, False, Nothing)
            Exit Sub
        End If
        If Not Tem_Itens_Para_Ver_Precos() Then Exit Sub
        Exibir_Tela(New UC_Movimento_Ver_Preco_Outra_Tabela(Me), Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
        Grava_Log_V2(Acao_INTERMEDIARIO.Edicao_NaoEncontrado, "Abriu a tela de Ver Preço em Outras Tabelas", True, True)
    End Sub

    ''' <summary>
    ''' A Corporate edition feature; the items must all share one currency.
    ''' </summary>
    Private Sub B_Total_Outras_Moedas_MouseUp() Handles B_Total_Outras_Moedas.MouseUp
        ' Outside the Corporate edition only the standard message is shown.
        If Not Ambiente.Seguranca.Habilita_Corporate Then
            Exibir_Dialogo("Atenção", Ambiente.Sistema.Mensagem_Padrao_Para_Corporate, Retorna_Objeto_Foco_Aba_Atual, False, Nothing)
            Exit Sub
        End If
        ' OrElse stops before Tem_Itens_Para_Ver_Precos when the screen is disabled, so no item
        ' dialog appears then.
        If Not Tela_Em_Si.IsEnabled OrElse Not Tem_Itens_Para_Ver_Precos() Then Exit Sub
        ' Items whose Ordem_Prod_Serv finds no Prod_Serv drop out of the join. The query runs when
        ' Distinct.Count is read.
        Dim Itens_Outras_Moedas = From it As Movimento_Item_Saida In Controlador_Movimento.Controlador_Itens.Lista_Sem_Excluidos
                                  Join ps In Controlador_Movimento.Contexto_Lista.Set(Of Prod_Serv)() On it.Ordem_Prod_Serv Equals ps.Ordem
                                  Select ps.Ordem_Moeda
        ' Example: currencies {1, 1, 2} give 2 distinct values and are refused; {1, 1} gives 1 and
        ' opens the panel.
        If Itens_Outras_Moedas.Distinct.Count > 1 Then
            Exibir_Dialogo("Atenção", "Esta venda possui itens com moedas diferentes. Será possível visualizar o total em outras moedas somente em vendas que possuem itens com a mesma moeda.", Retorna_Objeto_Foco_Aba_Atual, False, Nothing)
            Exit Sub
        End If
        Exibir_Tela(New UC_Movimento_Ver_Preco_Outra_Moeda(Me), Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
        Grava_Log_V2(Acao_INTERMEDIARIO.Edicao_NaoEncontrado, "Abriu a tela de Ver Preço em Outras Moedas", True, True)
    End Sub

    ''' <summary>
    ''' Only a loaded sale (being edited or deleted) with items has prices to show.
    ''' </summary>
    Private Function Tem_Itens_Para_Ver_Precos() As Boolean
        ' Example: a sale not yet loaded, so neither editing nor deleting, is refused even when it
        ' has items.
        If (Controlador_Movimento.Situacao_Linha <> JaltaRio_Classe_Dados.Situacao_Linha.Editando And Controlador_Movimento.Situacao_Linha <> JaltaRio_Classe_Dados.Situacao_Linha.Excluindo) _
            OrElse Controlador_Movimento.Controlador_Itens.Lista.Count <= 0 Then
            Exibir_Dialogo("Atenção", "Nenhum produto ou serviço foi lançado ainda.", Retorna_Objeto_Foco_Aba_Atual, False, Nothing)
            Return False
        End If
        Return True
    End Function

#End Region

#Region "Operation swap, NFC-e consult and DANFE printing as the sale screens do them"

    ''' <summary>
    ''' The connection is checked first. The operation cannot change once the sale is effected,
    ''' when the settings forbid it, or when the customer's default operation is required.
    ''' </summary>
    Public Sub Button_Troca_Operacao_Click()
        ' Runs before any rule, so a connection problem surfaces before the effected or settings
        ' checks.
        Verifica_Conexao_Base_Dados()

        If Controlador_Movimento.Linha.Efetivado_Estoque OrElse Controlador_Movimento.Linha.Efetivado_Financeiro Then
            Exibir_Dialogo("Atenção", "Esta " & Controlador_Movimento.Entrada_Saida_Minusculo & " já foi efetivada e não pode ter a operação alterada.")
            Exit Sub
        End If
        If Not Controlador_Movimento.Configuracoes_Movimento.ALTERAR_OPERACAO_PADRAO Then
            Exibir_Dialogo("Atenção", "Essa tela está configurada para não permitir alteração de operação.")
            Exit Sub
        End If
        ' Only when the setting is on and the customer has a default exit operation (non-zero
        ' Ordem) is the swap locked.
        If Controlador_Movimento.Configuracoes_Movimento.EXIGE_OPERACAO_PADRAO_CLIENTE AndAlso Controlador_Movimento.Controlador_Cli_For.Linha.Ordem_Operacao_Padrao_Saida <> 0 Then
            Exibir_Dialogo("Atenção", "Essa tela está configurada para exigir operação padrão do cliente, não podendo ser alterada.")
            Exit Sub
        End If
        ' The timing rules get the swap button as the element to return focus to.
        If Not Validar_Momento_Troca(MovementScreenBase.Tipo_Troca.Operacao, Button_Troca_Operacao) Then Exit Sub

        ' The swap panel answers through OnTrocaOperacaoConcluida; with the shortcut screen open it
        ' is shown over that screen.
        _UC_Troca_Operacao = New UC_Movimento_Troca_Operacao_Saida(Me)
        Dim Container_Desabilitar As Grid = Tela_Em_Si
        ' With the swap shortcut screen open, the panel goes into Tela_Raiz but disables the
        ' shortcut screen's content instead of this screen's.
        If Tela_Atalho_Troca_Aberta Then
            Container_Desabilitar = _Tela_Atalhos_Troca.Tela_Em_Si
            _UC_Troca_Operacao.Container = Tela_Raiz
            _UC_Troca_Operacao.Container_Desabilitar = Container_Desabilitar
        End If
        ' The panel's answer comes through the Handles clause on OnTrocaOperacaoConcluida, because
        ' it is stored in the WithEvents field.
        Exibir_Tela(_UC_Troca_Operacao, Tela_Raiz, Container_Desabilitar)
    End Sub

    Private Sub B_NFCe_Consultar_MouseUp() Handles B_NFCe_Consultar.MouseUp
        If Controlador_Movimento.Linha_Nova Then
            Exibir_Dialogo("Atenção", "Encontre ou grave uma " + Controlador_Movimento.Entrada_Saida + ".", Retorna_Objeto_Foco_Aba_Atual)
            Exit Sub
        End If
        ' Blocked in offline contingency, whether or not the database is offline.
        If Ambiente.Filial_Atual.Instancia.NFCe_Tipo_Emissao = Enumerador.Movimento.NFe.NFe_Tipo_Emissao.Contingencia_OffLine Then
            Exibir_Dialogo("Atenção", "Não é possível consultar uma NFC-e em Contigência Offline.", Retorna_Objeto_Foco_Aba_Atual)
            Exit Sub
        End If
        Try
            ' The fiscal documents are read again from the database for this Ordem before checking
            ' what was issued.
            Controlador_Movimento.Controlador_Documentos_Fiscais.Pesquisar(Controlador_Movimento.Linha.Ordem)
            ' The sale must have a document of the "65" kind; otherwise the user is told the NFC-e
            ' was not issued and no screen opens.
            If Not Controlador_Movimento.Controlador_Documentos_Fiscais.Tem_Documento("65") Then
                Exibir_Dialogo("Atenção", "NFCe não emitida.")
                Exit Sub
            End If
            Dim Tela_Consult_NFe As New Tela_Consult_NFe(Tela_Raiz, Tela_Em_Si, Enumerador.Movimento.Identificacao_Documento.NFCe)
            Tela_Consult_NFe.Titulo.Text = "Consultar NFC-e"
            Tela_Consult_NFe.Controlador = Controlador_Movimento.Controlador_Movimento_NFe
            ' The receipt query for the NFC-e runs as the display callback, after the screen is
            ' shown.
            Exibir_Tela(Tela_Consult_NFe, Tela_Raiz, Tela_Em_Si, True, 300, 0, True,
                        Sub() Controlador_Movimento.Controlador_Movimento_NFe.Consultar_Recibo_Autorizacao(Enumerador.Movimento.Identificacao_Documento.NFCe))
            ' Logged once the screen is shown. A failure in any step above goes to the Catch
            ' instead.
            Grava_Log_V2(Acao_INTERMEDIARIO.IMPRESSAO_VISUALIZACAO, "Consultou NFCe")
        Catch ex As Exception
            Exibir_Dialogo("Atenção", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Prints the NFC-e DANFE when the NF-e controller asks for it; the controller's message tells
    ''' whether it was printed.
    ''' </summary>
    Private Sub Controlador_Movimento_NFe_Processar_Impressao_Danfe()
        Try
            Dim classe_danfe As S9_Classes.IClasse_Danfe = New S9_Classes.Classe_Danfe()
            ' Opens the DANFE for this single sale, passed as a one-element array of Ordem values.
            classe_danfe.Abrir_Danfe(Controlador_Movimento.Controlador_Movimento_NFe, Enumerador.Movimento.Identificacao_Documento.NFCe, {Controlador_Movimento.Linha.Ordem}, True)
            Controlador_Movimento.Controlador_Movimento_NFe.Mensagem = "Danfe Impresso."
            Grava_Log_V2(Acao_INTERMEDIARIO.IMPRESSAO, "Imprimiu DANFE NFCe ")
        Catch ex As Exception
            ' On failure the controller's message states that nothing was printed, and the error
            ' is shown modally.
            Controlador_Movimento.Controlador_Movimento_NFe.Mensagem = "Danfe não Impresso."
            Dialogo_Modal.Mostrar("Atenção", ex.Message, Retorna_Objeto_Foco_Aba_Atual)
        End Try
    End Sub

    ''' <summary>
    ''' This layout has no service-only panels, so its stock panels show services too.
    ''' </summary>
    Public Sub Mostra_Oculta_Efetivacao()
        ' Hands over every stock and financial effect panel; the shared routine decides which of
        ' them show.
        Modulo_Movimento_Saida.Mostra_Oculta_Efetivacao(Me, Controlador_Movimento, Conteudo_Estoque_Efetivado, Conteudo_Estoque_Nao_Efetivado, Conteudo_Estoque_Desefetivado,
                                                        Conteudo_Financ_Efetivado, Conteudo_Financ_Nao_Efetivado, Conteudo_Financ_Desefetivado)
    End Sub

    ''' <summary>
    ''' Runs the screen's Ocultar_Aba_Efetivacao storyboard on the given effect tab.
    ''' </summary>
    Private Sub Ocultar_Aba_Efetivacao(Alvo As FrameworkElement)
        ' FindResource throws when the key is missing. The result is implicitly converted to
        ' Storyboard.
        Dim storyBoard As Animation.Storyboard = FindResource("Ocultar_Aba_Efetivacao")
        For Each Timeline As Animation.Timeline In storyBoard.Children
            ' Retargets every child timeline at Alvo, so the one storyboard serves whichever tab
            ' is passed.
            Animation.Storyboard.SetTarget(Timeline, Alvo)
        Next
        storyBoard.Begin()
    End Sub

#End Region

#Region "E-mail, booklet and dispatch sheet as the sale screens do them"

    ''' <summary>
    ''' The e-mail, booklet and dispatch screens open over the shortcut screen while it is in front.
    ''' </summary>
    Private Function Containers_Atalho() As Grid()
        ' Element 0 is the root grid and element 1 the content grid to disable, for the shortcut
        ' screen when it is a child of Tela_Raiz.
        If Tela_Atalho IsNot Nothing AndAlso Tela_Raiz.Children.Contains(Tela_Atalho) Then Return {Tela_Atalho.Tela_Raiz, Tela_Atalho.Tela_Em_Si}
        Return {Tela_Raiz, Tela_Em_Si}
    End Function

    Public Sub B_Email_MouseUp()
        If Controlador_Movimento.Linha_Nova Then
            Exibir_Dialogo("Atenção", "Encontre ou grave uma " & Controlador_Movimento.Entrada_Saida_Minusculo & ".", Retorna_Objeto_Foco_Aba_Atual(), False, Nothing)
            Exit Sub
        End If
        Dim Containers = Containers_Atalho()
        ' The multi-contact e-mail panel gets the whole screen, and opens on the grids
        ' Containers_Atalho picked.
        Exibir_Tela(New UC_Movimento_Enviar_Email_Varios_Contatos(Me), Containers(0), Containers(1), True, 300, 0, True, Nothing, Nothing, True, Nothing)
        Grava_Log_V2(Acao_INTERMEDIARIO.Operacionais, "Abriu Tela de Enviar Email", True, True)
    End Sub

    Public Sub B_Ticket_PDF_Email_MouseUp()
        If Controlador_Movimento.Linha_Nova Then
            Exibir_Dialogo("Atenção", "Encontre ou grave uma " & Controlador_Movimento.Entrada_Saida_Minusculo & ".", Retorna_Objeto_Foco_Aba_Atual(), False, Nothing)
            Exit Sub
        End If
        Dim Containers = Containers_Atalho()
        ' Same guard and placement as B_Email_MouseUp, for sending the ticket as a PDF.
        Exibir_Tela(New UC_Movimento_Enviar_Email_Ticket_PDF(Me), Containers(0), Containers(1), True, 300, 0, True, Nothing, Nothing, True, Nothing)
        Grava_Log_V2(Acao_INTERMEDIARIO.Operacionais, "Abriu Tela de Enviar Ticket Email", True, True)
    End Sub

    ''' <summary>
    ''' Custom booklets need a saved sale with its financial part effected, printing allowed and
    ''' prints left; the observations panel comes first, and its Confirmou leads to the layout.
    ''' </summary>
    Public Sub B_Carne_Customizado_MouseUp()
        Dim Containers = Containers_Atalho()
        Dim Elemento_Para_Ocultar As FrameworkElement = _UC_Movimento_Prod_Serv_Cabecalho.Busca_ProdServ
        ' Over the shortcut screen, the refusal dialog is tied to its booklet button instead of
        ' the product search.
        If Containers(0) IsNot Tela_Raiz Then Elemento_Para_Ocultar = Tela_Atalho.B_Carne

        ' The first failing rule fills Mensagem; rules after it are not checked.
        Dim Mensagem As String = Nothing
        If Controlador_Movimento.Linha_Nova Then
            Mensagem = "Encontre ou grave uma " & Controlador_Movimento.Entrada_Saida_Minusculo & "."
        ElseIf Not Controlador_Movimento.Linha.Efetivado_Financeiro Then
            Mensagem = "Você deve primeiro efetivar o financeiro."
        ElseIf Not Permitir_Impressao() Then
            ' Permitir_Impressao already showed its dialog, so this exits without another.
            Exit Sub
        Else
            Try
                ' Throws when no more slip or booklet prints are allowed; its message becomes the
                ' dialog text.
                Classe_Financeiro_Contas_Manutencao_v2.Verificar_Quantidade_Impressoes_Boleto_Carne_Permitidas()
            Catch ex As Exception
                Mensagem = ex.Message
            End Try
        End If
        If Mensagem IsNot Nothing Then
            ' The refusal dialog sits on the same grids the panel would have used.
            Dialogo.Exibir(Containers(0), Containers(1), "Atenção", Mensagem, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Elemento_Para_Ocultar, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        ' Assigning the WithEvents field moves the Confirmou handler to the new panel.
        _UC_Observacoes_Carne = New ObservacoesCarneControl()
        ' The panel opens on the grids Containers_Atalho picked; nothing else happens until its
        ' Confirmou.
        Exibir_Tela(_UC_Observacoes_Carne, Containers(0), Containers(1))
    End Sub

    ''' <summary>
    ''' Invoices print as on the sale screens: a saved sale and the print rule, then its receivables.
    ''' </summary>
    Public Sub B_Imprimir_Faturas_MouseUp()
        If Controlador_Movimento.Linha_Nova Then
            Exibir_Dialogo("Atenção", "Encontre ou grave uma " & Controlador_Movimento.Entrada_Saida_Minusculo & ".", Retorna_Objeto_Foco_Aba_Atual(), False, Nothing)
            Exit Sub
        End If
        ' Stops on sales whose print is refused; the refusal dialog comes from Permitir_Impressao.
        If Not Permitir_Impressao() Then Exit Sub
        ' The shared sale routine issues the invoices of this sale.
        Modulo_Movimento_Saida.Emitir_Faturas(Me, Controlador_Movimento)
    End Sub

    Public Sub B_Folha_Despacho_MouseUP()
        If Controlador_Movimento.Linha_Nova Then
            Exibir_Dialogo("Atenção", "Encontre ou grave uma " & Controlador_Movimento.Entrada_Saida_Minusculo & ".", Retorna_Objeto_Foco_Aba_Atual(), False, Nothing)
            Exit Sub
        End If
        If Not Permitir_Impressao() Then Exit Sub

        Dim Containers = Containers_Atalho()
        ' The dispatch sheet is built from the customer line of the sale.
        Dim Tela_de_Despacho As New Tela_Folha_Despacho(Controlador_Movimento.Controlador_Cli_For.Linha)
        ' The dispatch printer (Argox) settings of the sale screen; the temperature is an integer there.
        Tela_de_Despacho.Controlador.Temperatura_Argox = Convert.ToInt32(Controlador_Movimento.Configuracoes_Movimento.TEMPERATURA_DESPACHO_ARGOX)
        Tela_de_Despacho.Controlador.Margem_Esquerda = Controlador_Movimento.Configuracoes_Movimento.DESPACHO_ARGOX_MARGEM_ESQUERDA
        Tela_de_Despacho.Controlador.Margem_Superior = Controlador_Movimento.Configuracoes_Movimento.DESPACHO_ARGOX_MARGEM_SUPERIOR
        ' The sheet gets this screen as its parent.
        Tela_de_Despacho.Tela_Pai = Me
        Exibir_Tela(Tela_de_Despacho, Containers(0), Containers(1))
        Grava_Log_V2(Acao_INTERMEDIARIO.Abriu_Tela_do_modulo, "Abriu Tela de Folha de Despacho", True, True)
    End Sub

#End Region

#Region "Ticket as the sale screens print it"

    Public Sub B_Ticket_MouseUp()
        ' Forwards to the overridable routine, so derived screens can change the ticket flow
        ' behind the same button.
        Chamar_Imprimir_Ticket()
    End Sub

    ''' <summary>
    ''' A saved sale, the ticket permission, the sale screen's and the operation's rules on effected
    ''' sales and the print rule come first. The layout is the branch's default, else the
    ''' operation's model, else the one the user picks; Acao_Apos_Ticket runs after each exit.
    ''' </summary>
    Protected Overridable Sub Chamar_Imprimir_Ticket()
        ' The function is used as a delegate and its return value is dropped. Each exit path below
        ' either runs it or passes it on.
        Acao_Apos_Ticket = AddressOf Retorna_Objeto_Foco_Aba_Atual
        Dim Mensagem As String = Nothing
        Dim Operacao = Controlador_Movimento.Controlador_Operacoes.Linha
        If Controlador_Movimento.Linha_Nova Then
            Mensagem = "Encontre ou grave uma " & Controlador_Movimento.Entrada_Saida_Minusculo & "."
        ElseIf Not Controlador_Movimento.Permissoes_Movimento.PODE_IMPRIMIR_TICKET("O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para imprimir Ticket.") Then
            Mensagem = "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para imprimir Ticket."
        ElseIf Controlador_Movimento.Configuracoes_Movimento.NAO_PERMITE_IMPRESSAO_TICKET_ANTES_EFETIVAR AndAlso Not Controlador_Movimento.Linha.Efetivado_Estoque AndAlso Not Controlador_Movimento.Linha.Efetivado_Financeiro Then
            Mensagem = "A tela está configurada para não permitir a impressão de ticket sem antes efetivar a Saída."
        ElseIf Operacao.Ticket_Efetivado AndAlso Operacao.Movimenta_Dinheiro AndAlso Not Controlador_Movimento.Linha.Efetivado_Financeiro Then
            Mensagem = "A operação está configurada para permitir a emissão do ticket após a efetivação."
        End If
        If Mensagem IsNot Nothing Then
            ' The dialog runs Acao_Apos_Ticket when it closes.
            Exibir_Dialogo("Atenção", Mensagem, Retorna_Objeto_Foco_Aba_Atual(), False, Acao_Apos_Ticket)
            Exit Sub
        End If
        If Not Permitir_Impressao() Then Exit Sub

        ' Operations that ask for it show the fiscal observations before the ticket.
        If Operacao.Mostrar_Tela_Ticket Then Modulo_Movimento_Saida.Exibir_Tela_Observacoes(Me, Controlador_Movimento)

        Dim Ordem_Layout As Int32 = 0
        ' The branch's layout wins over the operation's model when both flags are set.
        If Operacao.Padrao_Cadastro_Filiais_Ticket Then
            Ordem_Layout = Ambiente.Filial_Atual.Instancia.Ordem_Layout_Impressao_Ticket_Saida
        ElseIf Operacao.Usar_Seguinte_Modelo_Ticket Then
            Ordem_Layout = Operacao.Ordem_Layout_Impressao_Ticket
        End If

        If Ordem_Layout <> 0 Then
            ' A short-lived context is opened just to read the layout and is disposed when the
            ' block ends.
            Using ctx = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
                Dim Layout_Ticket As Layout_Impressao = (From Layout As Layout_Impressao In ctx.Set(Of Layout_Impressao)() Where Layout.Ordem = Ordem_Layout Select Layout).FirstOrDefault
                If Layout_Ticket Is Nothing Then
                    ' A missing layout ends the flow without running Acao_Apos_Ticket.
                    Exibir_Dialogo("Atenção", "Layout de ticket padrão não encontrado.")
                    Exit Sub
                End If
                ' Wrapping the found layout in a one-element list reuses the selection path,
                ' including the log and the after-ticket action.
                Busca_Basico_Ticket_Selecionou_Entidade({Layout_Ticket}.ToList)
            End Using
        ElseIf Operacao.Padrao_Cadastro_Filiais_Ticket OrElse Operacao.Usar_Seguinte_Modelo_Ticket Then
            ' Reached when a default is required by the operation but its Ordem is 0.
            Exibir_Dialogo("Atenção", "Nenhum layout de ticket padrão definido.")
        Else
            ' Over the shortcut screen the search anchors to its ticket button, with smaller margins.
            Dim Containers = Containers_Atalho()
            Dim Foco As Control = _UC_Movimento_Prod_Serv_Cabecalho.Busca_ProdServ
            Dim Tamanho_Tela As New Thickness(250, 150, 250, 150)
            If Containers(0) IsNot Tela_Raiz Then Foco = Tela_Atalho.B_Ticket : Tamanho_Tela = New Thickness(150, 50, 150, 50)

            ' Lists only receipt-type layouts in the search.
            Dim tipo_Layout As String = Ex_Enumeradores.Ler_Codigo(Enumerador.Layout_Configuravel.Enum_Tipos_Layout.Recibo_PIMACO)
            Dim Busca = New S9_Utilitarios_Dados.Tela_Busca_Basicos(Of Layout_Impressao, Layout_Impressao)(Containers(0), Containers(1), "Layouts de Tickets - Busca",
                                                                                     Foco, Nothing, "", Nothing,
                                                                                     Function(F) F.Tipo_Layout = tipo_Layout,
                                                                                     {"Nome", "Ordem", "Formato_Layout"}, "", {"Nome"}, Nothing,
                                                                                     Tamanho_Tela, Nothing, False, False, Nothing, Nothing,
                                                                                     Ambiente.Estilo_Borda_Fundo_Modulos.Padrao, 0, True, True, True, "", Nothing,
                                                                                     S9DbContext.Modelo_Base.Padrao, Nothing)
            AddHandler Busca.Selecionou_Entidade, AddressOf Busca_Basico_Ticket_Selecionou_Entidade
            ' Closing the search window also runs the after-ticket action.
            AddHandler Busca.Fechou_Janela, Sub() If Acao_Apos_Ticket IsNot Nothing Then Acao_Apos_Ticket()
        End If
    End Sub

    ''' <summary>
    ''' Nothing exits without the after-ticket action; an empty list skips printing but runs it.
    ''' A layout format of "M" is the matrix-printer flag.
    ''' </summary>
    Protected Sub Busca_Basico_Ticket_Selecionou_Entidade(Entidades_Selecionadas As List(Of Layout_Impressao))
        If Entidades_Selecionadas Is Nothing Then Exit Sub
        Dim Linha As Layout_Impressao = Entidades_Selecionadas.FirstOrDefault
        If Linha IsNot Nothing Then
            Impressao_Ticket_Customizada(Linha.Ordem, Linha.Formato_Layout = "M")
            ' Logs with the layout's name, after printing was handed over.
            Grava_Log_V2(Acao_INTERMEDIARIO.Imprimiu, "Imprimiu Ticket " & Linha.Nome, True, True)
        End If
        ' Runs whether or not a layout was in the list, but not for Nothing.
        If Acao_Apos_Ticket IsNot Nothing Then Acao_Apos_Ticket()
    End Sub

    ''' <summary>
    ''' Prints the sale's movement on the computer's default ticket printer, or on the one the user picks, behind a
    ''' wait indicator (the sale screens' shared printing).
    ''' </summary>
    Private Sub Impressao_Ticket_Customizada(Ordem_Layout As Int32, Optional Ticket_Matricial As Boolean = False)
        ' The printer comes to the lambda from Imprimir_Com_Espera. A printing failure shows the
        ' exception's own message.
        Modulo_Movimento_Saida.Imprimir_Com_Espera(Me, Ambiente.Computador_Atual.Impressora_Padrao_Ticket,
                                                   Sub(Impressora) Modulo_Relatorios.Imprimir_Relatorio_Paginado_v2(Tipos_Relatorio.Movimento, -1, "", Ordem_Layout,
                                                                                                                        False, True, Impressora, True, Ordem_Movimento:=Controlador_Movimento.Linha.Ordem),
                                                   Sub(ex) Exibir_Dialogo("Atenção", ex.Message))
    End Sub

#End Region

#Region "Service order import as the sale screens do it"

    ''' <summary>
    ''' Refused offline, when the screen takes no services, on an effected sale or without the
    ''' permission. The customer's Ordem pre-fills the order filter.
    ''' </summary>
    Private Sub Importar_Ordem_Servico_MouseUp() Handles Importar_Itens_OS.MouseUp
        Dim Mensagem As String = Nothing
        ' Built up front because it is both the argument of the permission check and the dialog
        ' text.
        Dim Sem_Permissao As String = "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para importar ordem de serviço."
        ' Checked in order: offline base, services disallowed, effected sale, then permission; the
        ' first failing one is shown.
        If Ambiente.Banco_Dados.Base_OffLine Then
            Mensagem = "Não será possível importar uma ordem de serviço quando estiver em modo offline."
        ElseIf Not Controlador_Movimento.Configuracoes_Movimento.PERMITIR_SERVICOS Then
            Mensagem = "Essa tela está configurada para não aceitar serviços."
        ElseIf Controlador_Movimento.Linha.Efetivado_Estoque OrElse Controlador_Movimento.Linha.Efetivado_Financeiro Then
            Mensagem = "Esta saída já foi efetivada e não pode ser alterada."
        ElseIf Not Controlador_Movimento.Permissoes_Movimento.VENDAS_PODE_IMPORTAR_OS(Sem_Permissao) Then
            Mensagem = Sem_Permissao
        End If
        If Mensagem IsNot Nothing Then
            Exibir_Dialogo("Atenção", Mensagem, Retorna_Objeto_Foco_Aba_Atual(), False, Nothing)
            Exit Sub
        End If

        ' The import screen opens from this screen's grids and returns focus to the product
        ' search.
        Dim Tela_OS = New ServiceOrderImportScreen(ServiceOrderImportScreen.Aberta_Por.Tela_Saida, Tela_Raiz, Tela_Em_Si, _UC_Movimento_Prod_Serv_Cabecalho.Busca_ProdServ)
        Tela_OS.Controlador_OS.Controlador_Filtro.Detalhe_Cli_For.Valor_Salvar = Controlador_Movimento.Controlador_Cli_For.Linha.Ordem
        ' The lambda captures Tela_OS, so Importar_Ordem_Servico gets the same screen's controller
        ' with the chosen order.
        AddHandler Tela_OS.Copiar_Detalhes_OS, Sub(Args As Copiar_Detalhes_OS_EventArgs) Importar_Ordem_Servico(Tela_OS, Args)
    End Sub

    ''' <summary>
    ''' An order whose items were already imported is refused. The check runs on a worker thread,
    ''' the import on the screen's; the items that failed are then listed.
    ''' </summary>
    Private Async Sub Importar_Ordem_Servico(Tela_OS As ServiceOrderImportScreen, Args As Copiar_Detalhes_OS_EventArgs)
        Dim Ordem_OS = Args.OS_Selecionada.Ordem
        ' The database check runs in Task.Run with its own context, which is disposed inside the
        ' worker.
        Dim Ja_Importada As Boolean = Await Task.Run(Function()
                                                         Using Contexto As S9DbContext = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
                                                             Return Contexto.Set(Of Movimento_Ordem_Servico_Importada)().Any(Function(I) I.Ordem_Movimento_Ordem_Servico = Ordem_OS)
                                                         End Using
                                                     End Function)
        ' Also refused when the same order is pending import in the current unsaved sale.
        If Ja_Importada OrElse Controlador_Movimento_Tela_Saida.OS_Importada_Pendente(Ordem_OS) Then
            Exibir_Dialogo("Atenção", "Os itens dessa ordem de serviço já foram importados.", Retorna_Objeto_Foco_Aba_Atual(), False, Nothing)
            Exit Sub
        End If

        ' The items go into the sale's list on the screen's thread: the list is bound to the screen.
        Dim Erros As Dictionary(Of Movimento_Item, Exception) = Controlador_Movimento_Tela_Saida.Importar_Itens_Ordem_Servico(Tela_OS.Controlador_OS)
        ' The import is logged even when some items failed, before the failures are listed.
        Grava_Log_V2(Acao_INTERMEDIARIO.Outras_Funcionalidades, "Importou Ordem de Serviço Número: " & Args.OS_Selecionada.Numero, False, True)
        ' Failed items are shown with their exceptions; with none failed, focus returns to the
        ' current tab.
        If Erros IsNot Nothing AndAlso Erros.Count > 0 Then
            UC_Movimento_Erro_Item_Nao_Importado.Exibir(Erros, Tela_Raiz, Tela_Em_Si, "Itens não importados", Retorna_Objeto_Foco_Aba_Atual())
        Else
            Retorna_Objeto_Foco_Aba_Atual().Focus()
        End If
    End Sub

#End Region

#Region "Operation swap errors and industry components"

    ''' <summary>
    ''' Lists the errors that stopped the operation swap in a popup beside the swap button.
    ''' </summary>
    Protected Sub Exibir_Dialogo_Operacao(Foco As FrameworkElement, Erros As List(Of Classe_Movimento.Erro_Troca_Operacao), Optional Callback As JaltaRioControls.JaltaRioPopup.DepoisMostrar = Nothing)
        Dim Tela_Erro As New TrocaOperacaoErroTela(Me, Erros)
        ' The popup anchors to Button_Troca_Operacao and runs Callback after it shows.
        Tela_Erro.Mostrar(Me, Button_Troca_Operacao, Callback)
    End Sub

    ''' <summary>
    ''' The industry components launch screen carries the whole flow for this sale.
    ''' </summary>
    Private Async Sub Lancar_Componente_Industria_MouseUp() Handles Lancar_Componente_Industria.MouseUp
        ' Awaited inside an Async Sub, so the handler returns to the event source at the first
        ' await.
        Await ComponentLaunchScreen.Processar_Componentes(Tela_Raiz, Tela_Em_Si, Controlador_Movimento)
    End Sub

#End Region

#Region "NFC-e cancellation, SAT menu and credit limit"

    ''' <summary>
    ''' The NFC-e cancellation and the SAT menu's cancel, query, consumer data and XML exports are the
    ''' sale screens' shared routines (Modulo_Movimento_Saida).
    ''' </summary>
    Private Sub B_NFCe_Cancelar_MouseUp() Handles B_NFCe_Cancelar.MouseUp
        ' The shared routine gets this screen's NF-e cancel permission check as a delegate.
        Modulo_Movimento_Saida.Cancelar_NFCe(Me, Controlador_Movimento, AddressOf Verificar_Permissao_Cancelar_NFe)
    End Sub

    Private Sub B_SAT_Cancelar_MouseUp() Handles B_SAT_Cancelar.MouseUp
        Modulo_Movimento_Saida.Cancelar_SAT(Me, Controlador_Movimento)
    End Sub

    Private Sub B_SAT_Consultar_MouseUp() Handles B_SAT_Consultar.MouseUp
        Modulo_Movimento_Saida.Consultar_SAT(Me, Controlador_Movimento)
    End Sub

    Private Sub B_SAT_Dados_Cliente_MouseUp() Handles B_SAT_Dados_Cliente.MouseUp
        ' A sale already authorised on SAT cannot have its consumer data edited.
        If Modulo_Movimento_Saida.SAT_Autorizado(Me, Controlador_Movimento) Then Exit Sub
        ' A walk-in customer gets the walk-in editor, any other customer the full editor. Both
        ' return focus to the product search.
        If Controlador_Movimento.Controlador_Cli_For.Linha.Cliente_Balcao Then Edita_Cli_Balcao(AddressOf FocusProductSearch) Else Edita_Cli_For(AddressOf FocusProductSearch)
    End Sub

    Private Sub B_SAT_Exportar_XML_Suporte_MouseUp() Handles B_SAT_Exportar_XML_Suporte.MouseUp
        Modulo_Movimento_Saida.Exportar_XML_SAT(Me, Controlador_Movimento, False)
    End Sub

    Private Sub B_SAT_Exportar_XML_Distribuicao_MouseUp() Handles B_SAT_Exportar_XML_Distribuicao.MouseUp
        Modulo_Movimento_Saida.Exportar_XML_SAT(Me, Controlador_Movimento, False)
    End Sub

    Private Sub B_SAT_Exportar_XML_Distribuicao_Cancelamento_MouseUp() Handles B_SAT_Exportar_XML_Distribuicao_Cancelamento.MouseUp
        ' The cancellation export is the only call here that passes True.
        Modulo_Movimento_Saida.Exportar_XML_SAT(Me, Controlador_Movimento, True)
    End Sub

    ''' <summary>
    ''' The customer's credit limit tab shows what of the limit is used and what is left, as the
    ''' customer screen's exits tab does.
    ''' </summary>
    Private _Saldo_Disponivel As UC_Cli_For_Saidas_Saldo_Disponivel

    Private Sub Grid_Conteudo_Limite_Credito_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles Grid_Conteudo_Limite_Credito.MouseUp
        Dim Cli_For = Controlador_Movimento.Controlador_Cli_For.Linha
        ' A sale without a customer, or with Ordem 0, shows nothing.
        If Cli_For Is Nothing OrElse Cli_For.Ordem = 0 Then Exit Sub
        ' While the previous popup is not closed, a second one is not opened.
        If _Saldo_Disponivel IsNot Nothing AndAlso _Saldo_Disponivel.Situacao <> JaltaRioPopup_Situacao.Fechado Then Exit Sub
        Dim Utilizado As Decimal = Classe_Financeiro_Contas_v2.Limite_Credito_Utilizado_Cli_For(Cli_For.Ordem)
        ' Example: a limit of 1000 with 350 used shows 350 and 650; with 1200 used the balance is
        ' -200.
        _Saldo_Disponivel = New UC_Cli_For_Saidas_Saldo_Disponivel(Utilizado, Cli_For.Limite_Credito - Utilizado)
        _Saldo_Disponivel.Mostrar(Me, Grid_Conteudo_Limite_Credito)
    End Sub

#End Region

#Region "Ações da interface de movimento"

    ' The movement screens' actions (ITela_Movimento) run the buttons of this layout that do the
    ' same.
    Public Sub Ticket() Implements ITela_Movimento.Ticket
        B_Ticket_MouseUp()
    End Sub

    Public Sub Carne() Implements ITela_Movimento.Carne
        B_Carne_Customizado_MouseUp()
    End Sub

    Public Sub Carne_Codigo_Barras() Implements ITela_Movimento.Carne_Codigo_Barras
        B_Carne_Com_Codigo_Barras_MouseUp()
    End Sub

    Public Sub Fatura() Implements ITela_Movimento.Fatura
        B_Imprimir_Faturas_MouseUp()
    End Sub

    Public Sub Folha_Despacho() Implements ITela_Movimento.Folha_Despacho
        B_Folha_Despacho_MouseUP()
    End Sub

    Public Sub Enviar_Email() Implements ITela_Movimento.Enviar_Email
        B_Email_MouseUp()
    End Sub

    Public Sub Enviar_Ticket_PDF_Email() Implements ITela_Movimento.Enviar_Ticket_PDF_Email
        B_Ticket_PDF_Email_MouseUp()
    End Sub

    Public Sub Trocar_Operacao() Implements ITela_Movimento.Trocar_Operacao
        Button_Troca_Operacao_Click()
    End Sub

    ''' <summary>Checks the stock of the sale's items before a note is sent (TEF).</summary>
    Public Sub Verifica_Estoque_Movimento() Implements ITEF_Envio_Nota.Verifica_Estoque_Movimento
        ' Runs the stock check on the items of the current sale.
        Me.Controlador_Movimento.Controlador_Itens.Validar_Estoque_Itens()
    End Sub

    ''' <summary>
    ''' A dialog shown without its own closing action starts a new sale when closed, as on the
    ''' other movement screens.
    ''' </summary>
    Private Sub Finalizou_Dialogo_Interno()
        ' Resets the screen to a new sale.
        Novo(False)
    End Sub

    ''' <summary>
    ''' The complete template of the movement search shows its results as cards in a wrap panel
    ''' (the list is started when it has no source yet); any other template as a stacked list.
    ''' </summary>
    Private Sub Tela_Busca_Alterou_Template(Sender As Object, Nome_Template As String)
        ' Any other sender type is ignored.
        Dim Busca = TryCast(Sender, Tela_Busca_Simples(Of S9DbContext, Movimento, View_Movimento_Pesquisa, Classe_Movimento_Saida_Tela_Saida, Tela_Movimento_Saida))
        If Busca Is Nothing Then Exit Sub
        If Nome_Template = "Busca_Completa_Movimento" Then
            Dim Painel = TryCast(Busca.FindResource("ItemsPanel_WrapPanel"), ItemsPanelTemplate)
            If Painel IsNot Nothing Then Busca.ListBox_Busca.ItemsPanel = Painel
            ' The editable list is started when the search has no source yet, before the wrap mode
            ' flag is set.
            If Busca.ListBox_Busca.ItemsSource Is Nothing Then Busca.Controlador.Inicia_Lista_Editavel()
            Busca.Usar_Wrap_Panel = True
            ' Refreshing the default view redraws the existing items in the new panel.
            If Busca.ListBox_Busca.ItemsSource IsNot Nothing Then System.Windows.Data.CollectionViewSource.GetDefaultView(Busca.ListBox_Busca.ItemsSource).Refresh()
        Else
            Dim Painel = TryCast(Busca.FindResource("ItemsPanel_Stack"), ItemsPanelTemplate)
            ' Any template other than "Busca_Completa_Movimento" goes back to a stacked list,
            ' without touching the source or the wrap flag.
            If Painel IsNot Nothing Then Busca.ListBox_Busca.ItemsPanel = Painel
        End If
    End Sub

    ''' <summary>The movement chosen in the search is opened on the screen.</summary>
    Private Sub Tela_Busca_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As View_Movimento_Pesquisa)
        ' Cancelled searches and Nothing selections leave the current sale on screen.
        If Cancelado OrElse Entidade_Selecionada Is Nothing Then Exit Sub
        Try
            Selecionar(Entidade_Selecionada.Ordem)
        Catch ex As Exception
            ' A failed load shows its message with True, the same argument as the save and delete
            ' failure dialogs here.
            Exibir_Dialogo("Atenção", ex.Message, Retorna_Objeto_Foco_Aba_Atual(), True)
        End Try
    End Sub

#End Region

#Region "Apagar e desefetivar"

    ''' <summary>
    ''' The answer to the delete confirmation: "Sim" deletes the sale (its stock and financial
    ''' effects stay, as the question warns), logs it and starts a new sale.
    ''' </summary>
    Private Sub OnDialogConcluded(Dialogo_Origem As Dialogo, e As Dialogo_Concluido_EventArgs)
        ' The handler detaches first, so a reused dialog does not run the delete again.
        RemoveHandler Dialogo_Origem.Dialogo_Concluido, AddressOf OnDialogConcluded
        If e.Botao_Clicado <> "Sim" Then Exit Sub
        Try
            ' The log text is built before Apagar_Linha and Nova_Linha, so it holds the deleted
            ' sale's values.
            Dim Texto As String = "Ordem:" & Controlador_Movimento.Linha.Ordem & " Seq.:" & Controlador_Movimento.Linha.Sequencia &
                " Valor:" & Controlador_Movimento.Linha.Preco_Total_Com_Desconto_Somado &
                " Efetivado Estoque:" & If(Controlador_Movimento.Linha.Efetivado_Estoque.GetValueOrDefault(), "Sim", "Não") &
                " Efetivado Financeiro:" & If(String.Equals(Controlador_Movimento.Linha.Efetivado_Financeiro, "True", StringComparison.OrdinalIgnoreCase), "Sim", "Não")
            ' Delete, log, new line, then Novo(False). A delete that throws skips the log and the
            ' reset.
            Controlador_Movimento.Apagar_Linha()
            Grava_Log_V2(S9_Classe_Dados.Util.Log.Enum.Acao_BASICO.Apagar, Texto)
            Controlador_Movimento.Nova_Linha()
            Novo(False)
        Catch ex As Exception
            ' Focus goes back to the current tab after the dialog closes.
            Exibir_Dialogo("Atenção", ex.Message, Retorna_Objeto_Foco_Aba_Atual(), True, AddressOf Retorna_Foco_Aba_Atual)
        End Try
    End Sub

    ''' <summary>
    ''' Undoes the sale's effect on stock after the user confirms (the sale controller asks);
    ''' True when the sale's stock is no longer effected.
    ''' </summary>
    Private Async Function Funcoes_Desefetivar() As Task(Of Boolean)
        ' The True argument asks the sale controller to confirm with the user before undoing.
        Await Controlador_Movimento_Tela_Saida.Desefetivar_Movimento(True)
        ' A Nothing stock flag counts as not effected, so the result is True then.
        Return Not Controlador_Movimento.Linha.Efetivado_Estoque.GetValueOrDefault()
    End Function

    Private Sub Retorna_Foco_Aba_Atual()
        ' The null-conditional skips focusing when no target object is returned.
        Retorna_Objeto_Foco_Aba_Atual()?.Focus()
    End Sub

#End Region

#Region "Boletos"

    ''' <summary>
    ''' Generates, on another thread, the slips of the sale's accounts Contas (their Ordem) with the
    ''' demonstrative text Texto. The callbacks run on the screen's thread: Callback_Progresso with
    ''' the slips made, those still queued and the total; Callback_Erro with the problems found;
    ''' Callback_Sucesso with the generator once some slip was made.
    ''' </summary>
    Private Sub Abrir_Boletos(Contas As List(Of Integer), Callback_Sucesso As Action(Of Classe_Gera_Boletos), Callback_Erro As Action(Of List(Of String)),
                              Callback_Progresso As Action(Of Integer, Integer, Integer), Texto As String)
        ' Declared before construction so the success lambda can capture it; the lambda reads it
        ' when called, after assignment.
        Dim Gerador As Classe_Gera_Boletos = Nothing
        ' Dispatcher.Invoke runs each callback synchronously on the screen's thread and blocks the
        ' worker until it returns.
        Gerador = New Classe_Gera_Boletos(Sub(Erros) Dispatcher.Invoke(Sub() Callback_Erro(Erros)),
                                          Sub() Dispatcher.Invoke(Sub() Callback_Sucesso(Gerador)),
                                          Sub(Porcentagem, Posicao, Total) Dispatcher.Invoke(Sub() Callback_Progresso(Posicao, Total - Posicao, Total)))
        ' Generation is not awaited, so this method returns at once. A Nothing Texto becomes an
        ' empty string.
        Task.Run(Sub() Gerador.Gerar_Boletos(Contas, Enumerador.Financeiro.Tela_De_Origem.Movimentos, If(Texto, "")))
    End Sub

    ''' <summary>The wait screen shown over this screen (or the shortcut screen) while slips are made.</summary>
    Private Function Espera_Boletos() As Espera_Circular
        Dim Raiz As Grid = If(Tela_Atalho IsNot Nothing AndAlso Tela_Raiz.Children.Contains(Tela_Atalho), Tela_Atalho.Tela_Raiz, Tela_Raiz)
        ' Takes the last wait screen found in the visual tree under the root, or Nothing when
        ' there is none.
        Return TryCast(Arvore_Visual.Localiza_Visual_Children_Recursivo(Raiz, GetType(Espera_Circular)).LastOrDefault, Espera_Circular)
    End Function

    Private Sub Fechar_Espera_Boletos()
        Dim Espera = Espera_Boletos()
        ' Hides the wait screen when one is found; with none shown, nothing happens.
        If Espera IsNot Nothing Then Ocultar_Tela(Espera, 300, 0, True, Nothing, False, Nothing)
    End Sub

    ''' <summary>The slips were made: the e-mail screen opens with them.</summary>
    Private Sub Exibir_Email_Tela_Movimento_Boleto(Controlador As Classe_Gera_Boletos)
        Fechar_Espera_Boletos()
        ' The wait screen closes before the e-mail screen opens.
        Enviar_Boletos_Email(Controlador)
    End Sub

    Private Sub Erro_Exibido_Controlador_Gera_Boleto(Mensagens As List(Of String))
        Fechar_Espera_Boletos()
        ' Each problem goes on its own line of the dialog.
        Exibir_Dialogo("Atenção", String.Join(Environment.NewLine, Mensagens), Retorna_Objeto_Foco_Aba_Atual(), True, AddressOf Retorna_Foco_Aba_Atual)
    End Sub

    Private Sub Progresso_Controlador_Gera_Boleto(Recebidos As Integer, Adicionados_Fila As Integer, Maximo As Integer)
        Dim Espera = Espera_Boletos()
        ' Progress arriving after the wait screen closed is dropped.
        If Espera Is Nothing Then Exit Sub
        Espera.Progresso_Texto = "&P de &MAX (%%%%%%%%%%%)"
        ' The value is the count received; the maximum is the total.
        Espera.Progresso_Valor = Recebidos
        Espera.Progresso_Maximo = Maximo
    End Sub

    ''' <summary>
    ''' The complementary text was given (laser slips): the slips of the sale's receivable accounts
    ''' are made with it and opened for printing.
    ''' </summary>
    Private Sub carregar_Ordens(Texto As Object)
        Dim Contas As New Classe_Financeiro_Contas_v2(Enumerador.Financeiro.Pagar_Receber.Pagar, Enumerador.Financeiro.Tela_De_Origem.Movimentos)
        ' Reads the accounts under the sale's financial Ordem.
        Contas.Pesquisar_Por_Ordem_Pai(Controlador_Movimento.Linha.Ordem_Financeiro, True)
        Dim Tipo_Conta As String = Ex_Enumeradores.Ler_Codigo(Enumerador.Financeiro.Tipos_Conta.Receber)
        ' Only accounts whose type code is the receivable one are kept, by their Ordem.
        Dim Ordens As List(Of Integer) = (From c As IFinanceiro_Contas In Contas.Lista Where c.Codigo_Tipo_Conta = Tipo_Conta Select c.Ordem).ToList
        ' With no receivable accounts the method returns without showing a wait screen.
        If Ordens.Count = 0 Then Exit Sub

        Dim Raiz As Grid = Tela_Raiz
        Dim Em_Si As Grid = Tela_Em_Si
        If Tela_Atalho IsNot Nothing AndAlso Tela_Raiz.Children.Contains(Tela_Atalho) Then
            Raiz = Tela_Atalho.Tela_Raiz
            Em_Si = Tela_Atalho.Tela_Em_Si
        End If
        ' The wait screen is shown before generation starts, so Espera_Boletos finds it for
        ' progress and closing.
        Dim Espera As New Espera_Circular
        Espera.Mensagem.Text = ""
        Espera.Mensagem_Auxilixar.Text = "Iniciando ..."
        Espera.Mensagem_Auxilixar.Visibility = Visibility.Visible
        Exibir_Tela(Espera, Raiz, Em_Si, True, 50)

        ' On success the wait screen closes, the slips open, and laser printing is logged. Errors
        ' and progress use the shared handlers.
        Abrir_Boletos(Ordens,
                      Sub(Gerador)
                          Fechar_Espera_Boletos()
                          Gerador.Abrir_Boletos()
                          Grava_Log_V2(Acao_INTERMEDIARIO.IMPRESSAO, "Imprimiu boleto laser.", True, True)
                      End Sub,
                      AddressOf Erro_Exibido_Controlador_Gera_Boleto,
                      AddressOf Progresso_Controlador_Gera_Boleto,
                      CStr(Texto))
    End Sub

#End Region

#Region "Recebimento"

    ''' <summary>
    ''' Opens the sale's payment panel over the screen. Iniciar_Recebimento starts the receiving
    ''' (the save that follows the panel's confirmation then effects the sale's financial part and
    ''' checks the employee may receive); Exibir_Tela_Recebimento shows the panel; Forma_Dinheiro
    ''' goes straight to the cash form. A sale without items has nothing to receive.
    ''' </summary>
    Private Sub Chamar_Tela_Recebimento(Iniciar_Recebimento As Boolean, Exibir_Tela_Recebimento As Boolean, Optional Forma_Dinheiro As Boolean = False)
        ' Checked before the start flag, so a sale without items never sets _Iniciado_Receber.
        If Controlador_Movimento.Controlador_Itens.Lista_Sem_Excluidos.Count = 0 Then
            Exibir_Dialogo("Atenção", "Lance ao menos um produto ou serviço antes de receber.", Retorna_Objeto_Foco_Aba_Atual(), False, AddressOf Retorna_Foco_Aba_Atual)
            Exit Sub
        End If
        If Iniciar_Recebimento Then
            ' Only this method sets the flag. While it is True, further starting calls return
            ' here.
            If _Iniciado_Receber Then Exit Sub
            _Iniciado_Receber = True
        End If

        Prepara_Aba_Financeiro()
        ' Change is checked after the financial tab is prepared.
        _UC_Recebimento_Pagamento.Verifica_Troco(False)

        ' Already a child of Tela_Raiz means already shown, so the panel is not added twice.
        If Exibir_Tela_Recebimento AndAlso Not Tela_Raiz.Children.Contains(_UC_Recebimento_Pagamento) Then
            Exibir_Tela(_UC_Recebimento_Pagamento, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
        End If
        ' Cash mode is applied after the panel is on screen.
        If Forma_Dinheiro Then _UC_Recebimento_Pagamento.Forma_Dinheiro()
    End Sub

#End Region

#Region "Gravação"

    ''' <summary>A temporary warning balloon shown during a save; cleared when the save ends.</summary>
    Private Balao_Aviso_Temporario As JaltaRioBalaoAviso

    ''' <summary>The payment panel, when open over the screen, closes before the sale is saved.</summary>
    Private Sub Close_FormasPagamentoMenuFiscal()
        If _UC_Recebimento_Pagamento IsNot Nothing AndAlso Tela_Raiz.Children.Contains(_UC_Recebimento_Pagamento) Then
            ' Hidden only while it is a child of Tela_Raiz; when it is not open, nothing happens.
            Ocultar_Tela(_UC_Recebimento_Pagamento, 300, 0, True, Nothing, False, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' The sale's checks before it is saved (Validar_Movimento); a refusal is shown on the
    ''' balloon in use and in a dialog, and the save stops.
    ''' </summary>
    Private Function Antes_Gravar() As Boolean
        Try
            ' A refusal arrives as an exception; its message becomes the dialog text.
            Validar_Movimento()
            Return True
        Catch ex As Exception
            ' The failure is shown on the balloon chosen for the current situation before the
            ' dialog.
            Retornar_Balao_Recebimento_Conforme_Situacao().Exibir_Falha()
            Exibir_Dialogo("Atenção", ex.Message, Retorna_Objeto_Foco_Aba_Atual(), False, AddressOf Retorna_Foco_Aba_Atual)
            Return False
        End Try
    End Function

    ''' <summary>A new sale starts, through the start screen when the settings call it.</summary>
    Private Sub Chamar_Tela_Inicio()
        ' Calls Novo with False.
        Novo(False)
    End Sub

    ''' <summary>Lets the screen draw the balloon's busy state before the sale is written.</summary>
    Private Async Function Balao_Finalizou_Async() As Task
        ' Background is below Render priority, so pending drawing runs before this await resumes.
        Await Dispatcher.Yield(System.Windows.Threading.DispatcherPriority.Background)
    End Function

    ''' <summary>
    ''' Writes the sale with its items and logs it; the balloon in use shows the result and a
    ''' failure is shown in a dialog. True when written.
    ''' </summary>
    Private Async Function Processa_Baloes_Async() As Task(Of Boolean)
        Dim Balao = Retornar_Balao_Recebimento_Conforme_Situacao()
        ' Lets other queued work run before the save.
        Await Task.Yield()
        Try
            ' The save runs on the calling thread after the yield; the log follows only when it
            ' succeeds.
            Controlador_Movimento.Gravar()
            ' The log carries the sale's final total as saved.
            Grava_Log_V2(S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.SEM_ACAO, "Saída gravada. Total do Movimento: " & Controlador_Movimento.Linha.Preco_Final_Somado, True, True)
            Balao.Exibir_Sucesso()
            Return True
        Catch ex As Exception
            Balao.Exibir_Falha()
            ' The dialog returns focus to the current tab once closed.
            Exibir_Dialogo("Atenção", ex.Message, Retorna_Objeto_Foco_Aba_Atual(), True, AddressOf Retorna_Foco_Aba_Atual)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The saved sale shows its sequence in the header and its stock and financial state on the
    ''' effect tabs, and counts as unchanged.
    ''' </summary>
    Private Sub Mudar_Estado_Gravacao_Movimento_Cabecalho()
        ' The sequence given by the save shows in the header.
        TextBox_Sequencia.Text = CStr(Controlador_Movimento.Linha.Sequencia)
        Mostra_Oculta_Efetivacao()
        ' The sale counts as unchanged from this point.
        Controlador_Movimento.Movimento_Alterado = False
    End Sub

#End Region

#Region "Cartão (TEF) na gravação"

    ''' <summary>The answer to the last note sent during the card payment (cStat 100 when authorised).</summary>
    Private Retorno_ConsultaNF As Classe_Movimento_NFe.Retorno_Consulta_Situacao

    ''' <summary>The state of the window that holds the screen (Normal when it is not in one).</summary>
    Public ReadOnly Property WindowState As WindowState
        Get
            Dim Janela = Window.GetWindow(Me)
            ' Window.GetWindow returns Nothing when the screen is not hosted in a window, so
            ' Normal is returned then.
            Return If(Janela Is Nothing, WindowState.Normal, Janela.WindowState)
        End Get
    End Property

    ''' <summary>
    ''' Ends a note sent (or a receipt printed) during the card payment: the sale's fiscal documents are read again, a
    ''' note not authorised shows its reason, and the end is logged with the kind of document.
    ''' </summary>
    Private Function ConcluirEnvioNota(Tipo As Enumerador.TipoDocSaida) As System.Threading.Tasks.Task
        ' Taken and cleared at once, so each answer is reported at most one time.
        Dim Retorno = Retorno_ConsultaNF
        Retorno_ConsultaNF = Nothing
        ' Documents are read again only for a saved sale (non-zero Ordem).
        If Controlador_Movimento.Linha IsNot Nothing AndAlso Controlador_Movimento.Linha.Ordem <> 0 Then
            Controlador_Movimento.Controlador_Documentos_Fiscais.Pesquisar(Controlador_Movimento.Linha.Ordem)
        End If
        ' cStat 100 or an empty xMotivo shows nothing; any other cStat with a reason shows the
        ' reason.
        If Retorno IsNot Nothing AndAlso Retorno.cStat <> 100 AndAlso Not String.IsNullOrEmpty(Retorno.xMotivo) Then
            Exibir_Dialogo("Atenção", Retorno.xMotivo, Retorna_Objeto_Foco_Aba_Atual(), False, Nothing)
        End If
        ' Example: Tipo NFCe with no answer logs "Envio pelo TEF concluído (NFCe)" without cStat
        ' or reason.
        Grava_Log_V2(Acao_INTERMEDIARIO.SEM_ACAO, "Envio pelo TEF concluído (" & Tipo.ToString() & ")" &
                     If(Retorno Is Nothing, "", ": " & Retorno.cStat & " " & Retorno.xMotivo), True, True)
        ' The work is synchronous; an already completed task is returned.
        Return System.Threading.Tasks.Task.FromResult(0)
    End Function

    ''' <summary>
    ''' Starts the card payment (TEF) of what the sale receives by card, with this screen issuing the note and printing
    ''' the receipt; True when a payment started.
    ''' </summary>
    Private Function Iniciar_TEF_Cartao_Credito_Pagamento_Moeda_Digital() As System.Threading.Tasks.Task(Of Boolean)
        ' Set before the payment starts, so the controller reaches this screen through its
        ' ITEF_Envio_Nota members.
        Controlador_Movimento.TEF_Envio_Nota = Me
        Return Controlador_Movimento.Iniciar_Pagamento_TEF()
    End Function

    ''' <summary>
    ''' Waits for the card payment started to end (True when none was started); a payment that failed shows its reason
    ''' on the balloon used and in a dialog.
    ''' </summary>
    Private Async Function Aguarda_Finalizar_TEF_Cartao_Credito_Pagamento_Moeda_Digital(Balao As JaltaRioBalaoAviso) As System.Threading.Tasks.Task(Of Boolean)
        ' A payment that ends well returns True without showing anything.
        If Await Controlador_Movimento.Aguardar_Pagamento_TEF() Then Return True
        ' The null-conditional skips the balloon when none was passed; the dialog still shows the
        ' controller's TEF message.
        Balao?.Exibir_Falha()
        Exibir_Dialogo("Atenção", Controlador_Movimento.Mensagem_TEF, Retorna_Objeto_Foco_Aba_Atual(), False, Nothing)
        Return False
    End Function

#End Region

End Class
