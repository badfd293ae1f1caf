' Supplies the movement screen's small private helpers: routines that move keyboard focus or
' refresh tab state, predicates and key selectors over Movimento_Item rows, a routine that closes
' the discount and surcharge screens, and click handlers that bind toolbar buttons to existing
' action methods through Handles clauses. Most members are one-line methods whose signatures match
' delegate shapes, such as event handlers, Chamadas_Assincronas_Args callbacks, Boolean predicates
' and Integer selectors, so their addresses can be handed to other code. They share state held on
' this abstract screen, chiefly _UC_Movimento_Prod_Serv, Retorna_Objeto_Foco_Aba_Atual,
' Animando_Menu_Superior, _Iniciado_Receber, _UC_Desconto and _UC_Acrescimo.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports JaltaRioControls
Imports S9_Ambiente.Enumerador.Movimento
Imports S9_Classe_Dados.Util.Log.[Enum]
Imports S9_Classes
Imports S9_Funcoes

Partial Public MustInherit Class MovementScreenBase
    Inherits JaltaRioTela_Acoplavel


#Region "Propriedades"

#End Region

#Region "Foco"

    ''' <summary>
    ''' The signature fits a routed command's Executed handler, but the command arguments are never
    ''' read: every execution just runs Subir_Menu.
    ''' </summary>
    Private Sub OnMenuUpExecuted(ByVal sender As Object, ByVal e As System.Windows.Input.ExecutedRoutedEventArgs)

        Call Subir_Menu()

    End Sub

    Private Sub ShowScreensAfterMovementStart()

        Call Exibir_Telas_Apos_Iniciar_Movimento()

    End Sub

    ''' <summary>
    ''' Args is ignored; the focus step is wrapped in a UiCallback and invoked, rather than calling
    ''' FocusProductHeaderNext directly.
    ''' </summary>
    Private Sub RunFocusNextDeferred(ByVal Args As Chamadas_Assincronas_Args)

        Call New UiCallback(AddressOf FocusProductHeaderNext).Invoke()

    End Sub

    ''' <summary>
    ''' Asks WPF to move keyboard focus one element forward in tab order, starting from the
    ''' Prod_Serv header control. MoveFocus returns whether focus actually moved, and that result is
    ''' discarded here.
    ''' </summary>
    Private Sub FocusProductHeaderNext()

        _UC_Movimento_Prod_Serv.UC_Movimento_Prod_Serv_Cabecalho.MoveFocus(New System.Windows.Input.TraversalRequest(System.Windows.Input.FocusNavigationDirection.Next))

    End Sub

    ''' <summary>
    ''' Matches the EventHandler shape, and sender and e are unused. Like RunFocusNextDeferred, it
    ''' routes the reset of Animando_Menu_Superior through a UiCallback.
    ''' </summary>
    Private Sub ResetTopMenuAnimationHandler(ByVal sender As Object, ByVal e As EventArgs)

        Call New UiCallback(AddressOf ClearTopMenuAnimating).Invoke()

    End Sub

    Private Sub ClearTopMenuAnimating()

        Animando_Menu_Superior = False

    End Sub

    Private Sub MoveFocusNextElement()

        ' Moves focus starting from this screen itself rather than from a child control, so the
        ' next element is found relative to the screen's own position in tab order.
        MoveFocus(New System.Windows.Input.TraversalRequest(System.Windows.Input.FocusNavigationDirection.Next))

    End Sub

    Private Sub AddNewLine()

        _Controlador_Movimento.Nova_Linha()

    End Sub

    Private Sub ShowProductTabAndFocus()

        ' The tab is enlarged before Retorna_Objeto_Foco_Aba_Atual is read, so the focus lookup
        ' happens after Aumentar_Aba has run. If the lookup returns Nothing, the Focus call throws
        ' a NullReferenceException.
        Aumentar_Aba(Abas_Movimento.Prod_Serv, False)
        Call Retorna_Objeto_Foco_Aba_Atual.Focus()

    End Sub

    Private Sub MoveFocusNextSelf()

        MoveFocus(New System.Windows.Input.TraversalRequest(System.Windows.Input.FocusNavigationDirection.Next))

    End Sub

    Private Sub MoveFocusToNextControl()

        Call Mover_Foco_Proximo()

    End Sub

    Private Sub ShowReceiptTabFailure()

        ' Order matters: the receipt tab is enlarged, then the balloon picked by
        ' Retornar_Balao_Recebimento_Conforme_Situacao shows its failure state, and only then is
        ' _Iniciado_Receber cleared. The flag therefore stays True while the failure display is
        ' being set up.
        Aumentar_Aba(Abas_Movimento.Recebimento, False)
        Retornar_Balao_Recebimento_Conforme_Situacao().Exibir_Falha()
        _Iniciado_Receber = False

    End Sub

    Private Sub ShowSequenceErrorDialog()

        ' The message appends Controlador_Movimento.Entrada_Saida, so the wording names whatever
        ' that value holds. The current tab's focus object is passed together with True and
        ' Nothing as the remaining dialog arguments.
        Exibir_Dialogo("Erro ao gravar", "Não foi possível buscar o número da sequência. " & Controlador_Movimento.Entrada_Saida & " não gravada.", Retorna_Objeto_Foco_Aba_Atual, True, Nothing)

    End Sub

    Private Sub MoveFocusNextInScreen()

        MoveFocus(New System.Windows.Input.TraversalRequest(System.Windows.Input.FocusNavigationDirection.Next))

    End Sub

    Private Sub MoveFocusToNextTarget()

        Call Mover_Foco_Proximo()

    End Sub

    Private Sub MoveFocusToNextStep()

        Call Mover_Foco_Proximo()

    End Sub

#End Region

#Region "Filtros"

    ''' <summary>
    ''' Type test used as a child filter: TypeOf ... Is gives False for Nothing and True for any
    ''' subclass of UC_Movimento_Detalhes_Cliente.
    ''' </summary>
    Private Shared Function IsDetalhesClienteChild(ByVal Filho As Object) As Boolean

        Return TypeOf Filho Is UC_Movimento_Detalhes_Cliente

    End Function

    Private Shared Function IsDetalhesResumoChild(ByVal Filho As Object) As Boolean

        Return TypeOf Filho Is UC_Movimento_Detalhes_Resumo

    End Function

    Private Shared Function IsUserControlChild(ByVal Filho As Object) As Boolean

        ' IsUserControlItem has the same body; both accept any UserControl or subclass and reject
        ' Nothing.
        Return TypeOf Filho Is System.Windows.Controls.UserControl

    End Function

    Private Shared Function ReturnChildAsIs(ByVal Filho As Object) As Object

        ' Identity projection: returns the same reference it was given, not a copy or a wrapper.
        Return Filho

    End Function

    Private Shared Function IsUserControlItem(ByVal Filho As Object) As Boolean

        Return TypeOf Filho Is System.Windows.Controls.UserControl

    End Function

    Private Shared Function ReturnItemAsIs(ByVal Filho As Object) As Object

        Return Filho

    End Function

    Private Shared Function CastToMovementItem(ByVal Item As Object) As Movimento_Item

        ' CType throws InvalidCastException for an object that is not a Movimento_Item, and passes
        ' Nothing through as Nothing.
        Return CType(Item, Movimento_Item)

    End Function

    Private Shared Function IsProductServiceItem(ByVal Item As Movimento_Item) As Boolean

        ' Returns True only when the row's Tipo equals the code read for Tipos_Prod_Serv.Servico;
        ' any other Tipo gives False. Accessing Linha_Banco_Dados throws if the item or its row is
        ' Nothing.
        Return Item.Linha_Banco_Dados.Tipo = Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Tipos_Prod_Serv.Servico)

    End Function

#End Region

#Region "Foco Produtos e Serviços"

    Private Sub RunFocusProductHeaderDeferred(ByVal Args As Chamadas_Assincronas_Args)

        Call New UiCallback(AddressOf FocusProductHeaderNextDirect).Invoke()

    End Sub

    Private Sub FocusProductHeaderNextDirect()

        _UC_Movimento_Prod_Serv.UC_Movimento_Prod_Serv_Cabecalho.MoveFocus(New System.Windows.Input.TraversalRequest(System.Windows.Input.FocusNavigationDirection.Next))

    End Sub

    Private Sub SetProductServiceFocus()

        Call Setar_Foco_ProdServ()

    End Sub

    Private Sub FocusCustomerEditorNext()

        _UC_Edita_Cli_For.MoveFocus(New System.Windows.Input.TraversalRequest(System.Windows.Input.FocusNavigationDirection.Next))

    End Sub

    Private Sub FocusHeaderNext()

        _UC_Movimento_Prod_Serv.UC_Movimento_Prod_Serv_Cabecalho.MoveFocus(New System.Windows.Input.TraversalRequest(System.Windows.Input.FocusNavigationDirection.Next))

    End Sub

    Private Sub FocusProductSearchNext()

        _UC_Movimento_Prod_Serv.UC_Movimento_Prod_Serv_Cabecalho.Busca_ProdServ.MoveFocus(New System.Windows.Input.TraversalRequest(System.Windows.Input.FocusNavigationDirection.Next))

    End Sub

    Private Sub SetProductServiceFocusAgain()

        Call Setar_Foco_ProdServ()

    End Sub

    Private Sub MoveFocusToNextFromRoot()

        Call Mover_Foco_Proximo()

    End Sub

#End Region

#Region "Ticket"

    Private Sub InvokeAfterTicketAction()

        ' Acao_Apos_Ticket is optional. The Nothing check lets the screen run with no post-ticket
        ' action, and when one is assigned it runs synchronously inside this call.
        If Not Acao_Apos_Ticket Is Nothing Then

            Call Acao_Apos_Ticket()

        End If

    End Sub

    Private Sub MoveFocusToNextAfterEvent()

        Call Mover_Foco_Proximo()

    End Sub

#End Region

#Region "Erros"

    Private Shared Sub RethrowFirstError(ByVal ex As Exception)

        ' Throw ex raises the passed exception right here. Nothing in this method catches, wraps
        ' or logs it, so it propagates to the caller; RethrowSecondError behaves the same way.
        Throw ex

    End Sub

    Private Shared Sub RethrowSecondError(ByVal ex As Exception)

        Throw ex

    End Sub

#End Region

#Region "Carnê"

    Private Sub OnSearchCompletedHandler(ByVal sender As Object, ByVal e As Pesquisa_ConcluidaEventArgs)

        ' The search-completed arguments are not inspected, so every completed search writes the
        ' same barcode carnê log entry through a UiCallback.
        Call New UiCallback(AddressOf LogBarcodeCarnePrinted).Invoke()

    End Sub

    Private Sub LogBarcodeCarnePrinted()

        Call Grava_Log_V2(Acao_INTERMEDIARIO.Outros, "Imprimiu Carnê com Código de Barras", True, True)

    End Sub

#End Region

#Region "Gravar"

    Private Sub SaveMouseUpHandler()

        Call B_Gravar_MouseUp()

    End Sub

#End Region

#Region "Vendedores"

    Private Shared Function IsNotProductServiceItem(ByVal P As Movimento_Item) As Boolean

        ' Complement of IsProductServiceItem. For example, a row whose Tipo equals the Servico
        ' code gives True there and False here, and every other row gives the reverse.
        Return P.Linha_Banco_Dados.Tipo <> Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Tipos_Prod_Serv.Servico)

    End Function

    Private Shared Function SellerOrderKey(ByVal Itens As Movimento_Item) As Integer

        ' Key selector that returns the row's Ordem_Vendedor. SellerOrderKey2 reads
        ' Ordem_Vendedor2 in the same way, and IdentityInt and IdentityInt2 return their integer
        ' unchanged, for use as a key or element selector.
        Return Itens.Linha_Banco_Dados.Ordem_Vendedor

    End Function

    Private Shared Function IdentityInt(ByVal F As Integer) As Integer

        Return F

    End Function

    Private Shared Function SellerOrderKey2(ByVal Itens As Movimento_Item) As Integer

        Return Itens.Linha_Banco_Dados.Ordem_Vendedor2

    End Function

    Private Shared Function IdentityInt2(ByVal F As Integer) As Integer

        Return F

    End Function

#End Region

#Region "Descontos e Acréscimos"

    Private Sub HideDiscountAndSurchargeScreens()

        ' Depois_Calcula_Acrescimo_Desconto runs before any screen is hidden, and the financial
        ' tab is prepared only when Recebimento is the current tab.
        Call Depois_Calcula_Acrescimo_Desconto()

        If _Aba_Atual = Abas_Movimento.Recebimento Then

            Call Prepara_Aba_Financeiro()

        End If

        If Not _UC_Desconto Is Nothing Then

            ' The hide call receives FocusHeaderAfterDiscount as a callback argument. The field is
            ' set to Nothing right after the hide starts, so a repeated call skips this block and
            ' the log entry is written once per open screen.
            Modulo_Animacoes.Ocultar_Tela(_UC_Desconto, 300, 0, True, AddressOf FocusHeaderAfterDiscount, False, Nothing)
            _UC_Desconto = Nothing
            Call Grava_Log_V2(Acao_INTERMEDIARIO.Gravou, "Gravou Tela de Descontos", True, True)

        End If

        If Not _UC_Acrescimo Is Nothing Then

            ' This block does not depend on the discount block. If both screens are open, both are
            ' hidden and two log entries are written in the same call.
            Modulo_Animacoes.Ocultar_Tela(_UC_Acrescimo, 300, 0, True, AddressOf FocusHeaderAfterSurcharge, False, Nothing)
            _UC_Acrescimo = Nothing
            Call Grava_Log_V2(Acao_INTERMEDIARIO.Gravou, "Gravou Tela de Acréscimos", True, True)

        End If

    End Sub

    Private Sub FocusHeaderAfterDiscount()

        ' Same body as FocusHeaderAfterSurcharge and FocusHeaderNext: focus steps forward from the
        ' Prod_Serv header.
        _UC_Movimento_Prod_Serv.UC_Movimento_Prod_Serv_Cabecalho.MoveFocus(New System.Windows.Input.TraversalRequest(System.Windows.Input.FocusNavigationDirection.Next))

    End Sub

    Private Sub FocusHeaderAfterSurcharge()

        _UC_Movimento_Prod_Serv.UC_Movimento_Prod_Serv_Cabecalho.MoveFocus(New System.Windows.Input.TraversalRequest(System.Windows.Input.FocusNavigationDirection.Next))

    End Sub

#End Region

#Region "Itens"

    Private Shared Function IsItemNotDeleted(ByVal Item As Movimento_Item) As Boolean

        ' Filter that keeps rows whose Linha_Excluida is False, so rows flagged as deleted are
        ' dropped.
        Return Not Item.Linha_Banco_Dados.Linha_Excluida

    End Function

    Private Shared Function GetLineNumber(ByVal Item As Movimento_Item) As Integer

        ' Selector for the row's Numero_Linha, usable as an ordering key.
        Return Item.Linha_Banco_Dados.Numero_Linha

    End Function

    Private Shared Function CreateSellerTuple(ByVal Item As Movimento_Item) As Object

        ' Builds an anonymous type whose properties take the source names Ordem_Vendedor,
        ' Codigo_Vendedor and Nome_Vendedor. None of them is marked Key, so under VB rules two
        ' such objects are equal only when they are the same instance. Because the result is typed
        ' Object, callers can reach the properties only through late binding.
        Return New With {Item.Linha_Banco_Dados.Ordem_Vendedor, Item.Linha_Banco_Dados.Codigo_Vendedor, Item.Linha_Banco_Dados.Nome_Vendedor}

    End Function

#End Region

#Region "Sequência"

    Private Sub ShowSequenceNotFoundDialog()

        ' Every argument is positional, so their order must match Dialogo.Exibir exactly. The
        ' title and message are fixed, the size is Tamanhos_Dialogo_Modal.Pequeno, and
        ' TextBlockExibicao_Sequencia is passed among the arguments.
        Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "A Sequência informada não existe.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, TextBlockExibicao_Sequencia, Nothing, "", TextAlignment.Center, False, True, False)

    End Sub

    Private Sub MoveFocusNextOnRoot()

        MoveFocus(New System.Windows.Input.TraversalRequest(System.Windows.Input.FocusNavigationDirection.Next))

    End Sub

#End Region

#Region "Config Tela"

    Private Sub CallUserSwitch()

        Call Chamar_Troca_Usuario()

    End Sub

    Private Shared Function IsMovementItemPanel(ByVal Item As Object) As Boolean

        ' True for MovimentoInicioControl and its subclasses, and False for Nothing.
        Return TypeOf Item Is MovimentoInicioControl

    End Function

    Private Sub OnDialogClearHandler(ByVal sender As Dialogo, ByVal e1 As Dialogo_Concluido_EventArgs)

        ' The dialog's completion arguments are ignored: any completion runs the same action as
        ' the B_Limpar button.
        Call B_Limpar_MouseUp()

    End Sub

    Private Sub FocusProductServiceInitial()

        Call Setar_Foco_ProdServ()

    End Sub

    Private Sub FocusActiveTabIfAvailable()

        ' Guarded form: when Retorna_Objeto_Foco_Aba_Atual returns Nothing, nothing is focused
        ' instead of an exception being thrown. The member is read twice, once for the test and
        ' once for Focus.
        If Not IsNothing(Retorna_Objeto_Foco_Aba_Atual) Then

            Call Retorna_Objeto_Foco_Aba_Atual.Focus()

        End If

    End Sub

#End Region

#Region "Recursos Fiscais"

    Private Sub QueryReceiptAuthorizationDefault()

        Controlador_Movimento.Controlador_Movimento_NFe.Consultar_Recibo_Autorizacao(Identificacao_Documento.NFe)

    End Sub

    Private Sub AfterCancelMovement(ByVal Cancelou As Boolean)

        ' Verifica_Desefetivacao_Movimento runs only when Cancelou is True, but focus moves to the
        ' next control in either case.
        If Cancelou Then

            Verifica_Desefetivacao_Movimento()

        End If

        Mover_Foco_Proximo()

    End Sub

    Private Sub FindNfeDefault()

        ' Fixed to Identificacao_Documento.NFe. FindNfeAlt makes the same call with
        ' Identificacao_Documento.NFSe.
        Controlador_Movimento.Controlador_Documentos_Fiscais.Controlador_NFe_Eventos.Encontra_NFe(Identificacao_Documento.NFe)

    End Sub

    ''' <summary>
    ''' Same call as QueryReceiptAuthorizationDefault, but for NFCe instead of NFe.
    ''' </summary>
    Private Sub QueryReceiptAuthorizationAlt()

        Controlador_Movimento.Controlador_Movimento_NFe.Consultar_Recibo_Autorizacao(Identificacao_Documento.NFCe)

    End Sub

    Private Sub FindNfeAlt()

        Controlador_Movimento.Controlador_Documentos_Fiscais.Controlador_NFe_Eventos.Encontra_NFe(Identificacao_Documento.NFSe)

    End Sub

    Private Sub FocusActiveTab()

        ' Unguarded: this throws a NullReferenceException if Retorna_Objeto_Foco_Aba_Atual returns
        ' Nothing. FocusActiveTabIfPresent is the checked form, and FocusActiveTabAgain is
        ' identical to this one.
        Call Retorna_Objeto_Foco_Aba_Atual.Focus()

    End Sub

    Private Sub FocusActiveTabIfPresent()

        If Not IsNothing(Retorna_Objeto_Foco_Aba_Atual) Then

            Call Retorna_Objeto_Foco_Aba_Atual.Focus()

        End If

    End Sub

    Private Sub FocusActiveTabAgain()

        Call Retorna_Objeto_Foco_Aba_Atual.Focus()

    End Sub

#End Region

#Region "Botões"

    ''' <summary>
    ''' Each handler in this region is wired through its Handles clause and forwards to an existing
    ''' action method, discarding the sender and event arguments.
    ''' </summary>
    Private Sub OnCustomerSwapClick(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Button_Troca_Cli_For.Click

        Call Button_Troca_Cli_For_Click()

    End Sub

    Private Sub OnCustomerDetailEditClick(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Button_Editar_Detalhe_Cli_For.Click

        Call Button_Editar_Detalhe_Cli_For_Click()

    End Sub

    Private Sub OnCustomerAddClick(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Button_Adicionar_Cli_For.Click

        Call Button_Adicionar_Cli_For_Click()

    End Sub

    Private Sub OnCustomerInfoClick(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Button_Informacoes_Cli_For.Click

        Call Button_Informacoes_Cli_For_Click()

    End Sub

    Private Sub OnOperationSwapClick(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Button_Troca_Operacao.Click

        Call Button_Troca_Operacao_Click()

    End Sub

    Private Sub OnInboundInvoiceModelClick(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles B_Trocar_Modelo_Nota_Saida.Click

        Call Button_Troca_Modelo_Nota_Entrada_Click()

    End Sub

    Private Sub OnPresenceIndicatorClick(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Button_Troca_Presencial_Saida.Click

        Call Button_Troca_Indicador_Presencial_Click()

    End Sub

    Private Sub OnPriceTableSwapClick(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Button_Troca_Tabela.Click

        Call Button_Troca_Tabela_Click()

    End Sub

    Private Sub OnAdditionalNoteClick(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles B_Observacao_Adicional.Click

        Call B_Observacao_Adicional_Click()

    End Sub

    Private Sub OnSalesmanSwapClick(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles B_Trocar_Comissionado.Click

        Call B_Trocar_Comissionado_Click()

    End Sub

    ''' <summary>
    ''' The Entradas_Faixa_Pequena buttons reuse the same action methods as their counterparts
    ''' above, so both sets of buttons trigger identical behavior.
    ''' </summary>
    Private Sub OnCustomerSwapClickAlt(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Button_Troca_Cli_For_Entradas_Faixa_Pequena.Click

        Call Button_Troca_Cli_For_Click()

    End Sub

    Private Sub OnCustomerDetailEditClickAlt(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Button_Editar_Detalhe_Cli_For_Entradas_Faixa_Pequena.Click

        Call Button_Editar_Detalhe_Cli_For_Click()

    End Sub

    Private Sub OnCustomerAddClickAlt(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Button_Adicionar_Cli_For_Entradas_Faixa_Pequena.Click

        Call Button_Adicionar_Cli_For_Click()

    End Sub

    Private Sub OnOperationSwapClickAlt(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Button_Troca_Operacao_Entradas_Faixa_Pequena.Click

        Call Button_Troca_Operacao_Click()

    End Sub

    Private Sub OnPriceTableSwapClickAlt(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Button_Troca_Tabela_Entradas_Faixa_Pequena.Click

        Call Button_Troca_Tabela_Click()

    End Sub

    Private Sub OnAdditionalNoteClickAlt(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles B_Observacao_Adicional_Entrada.Click

        Call B_Observacao_Adicional_Click()

    End Sub

    Private Sub OnSaveClick(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles B_Gravar.Click

        ' SaveMouseUpHandler forwards to the same B_Gravar_MouseUp, so this click and that helper
        ' run the same path.
        Call B_Gravar_MouseUp()

    End Sub

    Private Sub OnReceiveClick(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles B_Receber.Click

        Call B_Receber_MouseUp()

    End Sub

    Private Sub OnStockClick(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles B_Estoque.Click

        Call B_Estoque_MouseUp()

    End Sub

    Private Sub OnClearClick(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles B_Limpar.Click

        Call B_Limpar_MouseUp()

    End Sub

    Private Sub OnSearchClick(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles B_Buscar.Click

        Call B_Buscar_MouseUp()

    End Sub

    Private Sub OnScreenConfigMouseDown(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles B_Config_Tela.Click

        Call B_Config_Tela_MouseDown()

    End Sub

    ''' <summary>
    ''' From here on, the handlers subscribe to MouseUp rather than Click. They receive
    ''' MouseButtonEventArgs and fire when any mouse button is released over the element.
    ''' </summary>
    Private Sub OnBarcodeCarneClick(ByVal sender As Object, ByVal e As MouseButtonEventArgs) Handles B_Carne_Com_Codigo_Barras.MouseUp

        Call B_Carne_Com_Codigo_Barras_MouseUp()

    End Sub

    Private Sub OnCustomCarneClick(ByVal sender As Object, ByVal e As MouseButtonEventArgs) Handles B_Carne_Customizado.MouseUp

        Call B_Carne_Customizado_MouseUp()

    End Sub

    Private Sub OnExitTicketClick(ByVal sender As Object, ByVal e As MouseButtonEventArgs) Handles B_Ticket_Saida.MouseUp

        Call B_Ticket_Saida_MouseUp()

    End Sub

    Private Sub OnPrintInvoicesClick(ByVal sender As Object, ByVal e As MouseButtonEventArgs) Handles B_Imprimir_Faturas.MouseUp

        Call B_Imprimir_Faturas_MouseUp()

    End Sub

    Private Sub OnDispatchSheetClick(ByVal sender As Object, ByVal e As MouseButtonEventArgs) Handles B_Folha_Despacho.MouseUp

        Call B_Folha_Despacho_MouseUP()

    End Sub

    Private Sub OnInboundReportClick(ByVal sender As Object, ByVal e As MouseButtonEventArgs) Handles B_Relatorio_Entrada.MouseUp

        Call B_Relatorio_Entrada_MouseUp()

    End Sub

    Private Sub OnEmailClick(ByVal sender As Object, ByVal e As MouseButtonEventArgs) Handles B_Email.MouseUp

        Call B_Email_MouseUp()

    End Sub

    Private Sub OnTicketPdfEmailClick(ByVal sender As Object, ByVal e As MouseButtonEventArgs) Handles B_Ticket_PDF_Email.MouseUp

        Call B_Ticket_PDF_Email_MouseUp()

    End Sub

    Private Sub OnTotalsClick(ByVal sender As Object, ByVal e As MouseButtonEventArgs) Handles B_Totais.MouseUp

        Call B_Totais_MouseUp()

    End Sub

    Private Sub OnFiscalNotesClick(ByVal sender As Object, ByVal e As MouseButtonEventArgs) Handles Obs_Fiscais.MouseUp

        Call Obs_Ficais_MouseUp()

    End Sub

    Private Sub OnImportOppositeOperationClick(ByVal sender As Object, ByVal e As MouseButtonEventArgs) Handles Importar_Operacao_Contraria.MouseUp

        Call B_Importar_Operacao_Contraria_Click()

    End Sub

    Private Sub OnExportInfoClick(ByVal sender As Object, ByVal e As MouseButtonEventArgs) Handles Informacoes_Exportacao.MouseUp

        Call B_Informacoes_Exportacao_MouseUp()

    End Sub

    Private Sub OnBarcodeCarneClickAlt(ByVal sender As Object, ByVal e As MouseButtonEventArgs) Handles Carne_Cod_Barras.MouseUp

        ' Carne_Cod_Barras runs the same action as B_Carne_Com_Codigo_Barras.
        Call B_Carne_Com_Codigo_Barras_MouseUp()

    End Sub

    Private Sub OnCloseDayClick(ByVal sender As Object, ByVal e As MouseButtonEventArgs) Handles Fechar_Dia.MouseUp

        Call B_Fechar_Dia_MouseUp()

    End Sub

    Private Sub OnImportItemsClick(ByVal sender As Object, ByVal e As MouseButtonEventArgs) Handles B_Importar_Itens.MouseUp

        Call B_Importar_Itens_Click()

    End Sub

#End Region

End Class
