' Helper routines for the sales (outgoing movement) screen. They lock or unlock the receipt panel
' based on the employee's permissions and the sale's financial state, and they decide where focus
' goes after a receipt, a save or a print. They also ask for confirmation before a sale is
' de-effectivated, and they turn a quote or sales order into a sale by copying it, writing the
' copy and deleting the source. Small shared functions cast untyped items and return their
' ordering keys so they can be used as projection or sort delegates. Nested classes hold the state
' that callbacks need: the payment-form permission check, the cash-withdrawal guard with its
' receipt window, and filters on fiscal document models.
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_DirtyChecker
Imports S9_Ambiente
Imports S9_Email
Imports S9_Sync_Classes
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media

Partial Public Class Tela_Movimento_Saida
    Inherits MovementScreenBase
    Implements ITEF_Envio_Nota

#Region "Propriedades"

#End Region

#Region "Métodos"

    Private Sub UpdateReceiptFieldsAccess()

        'Se o funcionário não tem permissão de gravar forma de pagamento nem de receber vendas, o aviso de não mexer no financeiro aparece
        If UC_Recebimento_Pagamento IsNot Nothing Then
            ' The warning is visible only when both permissions are denied. Example: the employee
            ' may receive sales but not write payment forms, so the warning is hidden.
            UC_Recebimento_Pagamento.Aviso_Financ_Movimento.Visibility = If(Not Controlador_Movimento.Permissoes_Movimento.VENDAS_PODE_GRAVAR_FORMA_PAGTO(False, Nothing) AndAlso Not Controlador_Movimento.Permissoes_Movimento.VENDAS_PODE_RECEBER_VENDAS(False, Nothing), Visibility.Visible, Visibility.Hidden)

            If Not Controlador_Movimento.Permissoes_Movimento.VENDAS_PODE_GRAVAR_FORMA_PAGTO(False, Nothing) AndAlso Not Controlador_Movimento.Permissoes_Movimento.VENDAS_PODE_RECEBER_VENDAS(False, Nothing) Then
                UC_Recebimento_Pagamento.Campos_Habilitados = False
            Else
                ' With at least one permission granted, the fields stay editable only while the
                ' financial part is neither effectivated nor de-effectivated. Example:
                ' Efetivado_Financeiro True gives Or = True, so the fields are disabled.
                UC_Recebimento_Pagamento.Campos_Habilitados = Not (Controlador_Movimento.Linha.Efetivado_Financeiro Or Controlador_Movimento.Linha.Desefetivado_Financeiro)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Works on the controller passed in, not the screen's field. It acts only when the
    ''' configuration clears the screen after a receipt.
    ''' </summary>
    Private Sub FocusNewButtonAfterReceipt(Controlador_Movimento As Classe_Movimento_Saida_Tela_Saida)

        If Controlador_Movimento.Configuracoes_Movimento.LIMPAR_APOS_RECEBIMENTO Then

            If Me.UC_Movimento_Inicio IsNot Nothing Then
                Dim UC As UC_Movimento_Inicio_Saida = _UC_Movimento_Inicio
                ' A disabled New button is never made the next focus target; Proximo_Foco then
                ' keeps whatever it held before.
                If UC.B_Nova.IsEnabled Then
                    UC.Proximo_Foco = UC.B_Nova
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' This cast and the key function after it fit an untyped Select followed by OrderBy on the
    ''' item's price-table order; the later pairs follow the same shape.
    ''' </summary>
    Private Shared Function CastToMovimentoItem(Item As Object) As Movimento_Item
        Return CType(Item, Movimento_Item)
    End Function

    Private Shared Function TablePriceOrderOf(Item As Movimento_Item) As Integer
        Return Item.Linha_Banco_Dados.Ordem_Tabela_Preco
    End Function

    Private Shared Function CastToMovimentoItemKey(Item As Object) As Movimento_Item
        Return CType(Item, Movimento_Item)
    End Function

    Private Shared Function TablePriceOrderKey(Item As Movimento_Item) As Integer
        Return Item.Linha_Banco_Dados.Ordem_Tabela_Preco
    End Function

    Private Shared Function CastToContasDetalhes(Item As Object) As View_Financeiro_Contas_Detalhes
        Return CType(Item, View_Financeiro_Contas_Detalhes)
    End Function

    Private Shared Function GetBillingCity(Item As View_Financeiro_Contas_Detalhes) As String
        Return Item.Cidade_Cli_For_Cob
    End Function

    ''' <summary>
    ''' Reading Value assumes the note has an issue date; with none set, the read fails instead of
    ''' giving a default date.
    ''' </summary>
    Private Shared Function GetNotaEmissaoDate(Data_Nota As Movimento_Documentos_Fiscais) As Date
        Return Data_Nota.Data_Emissao.Value
    End Function

    Private Shared Function CastToItemSelection(Item As Object) As Movimento_Item
        Return CType(Item, Movimento_Item)
    End Function

    Private Shared Function ItemTablePriceOrder(Item As Movimento_Item) As Integer
        Return Item.Linha_Banco_Dados.Ordem_Tabela_Preco
    End Function

    Private Sub OnConfirmDesefetivar(Argumento As Classe_Movimento.Confirmar_DesefetivacaoEventArgs)

        ' Entrada_Saida_Minusculo supplies the lowercase word for the movement, so the question
        ' fits this kind of movement.
        Dim Mensagem As String = "Deseja realmente desefetivar esta " + Controlador_Movimento.Entrada_Saida_Minusculo + "?"

        'Existe mensagem complementar
        If Argumento.Mensagem_Complementar IsNot Nothing AndAlso Argumento.Mensagem_Complementar.Trim.Length > 0 Then
            ' A complementary message made only of spaces is ignored, because its trimmed length
            ' is 0. Otherwise it goes on its own line above the question.
            Mensagem = Argumento.Mensagem_Complementar + vbNewLine + Mensagem
        End If

        Dim S As String

        ' The dialog offers Sim and Não, passes "Não" as its default, and uses the product search
        ' box as its focus control.
        S = S9_Funcoes.Dialogo_Modal.Mostrar("Atenção", Mensagem, _UC_Movimento_Prod_Serv.UC_Movimento_Prod_Serv_Cabecalho.Busca_ProdServ, New String() {"Sim", "Não"}, New String() {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", S9_Funcoes.Tamanhos_Dialogo_Modal.Normal)

        ' Only an exact "Não" cancels. Any other result leaves Cancelar as it was, so the
        ' de-effectivation goes ahead.
        If S = "Não" Then
            Argumento.Cancelar = True

        End If


    End Sub

    Private Sub MoveFocusToProdServ()

        ' Focus moves to the next element after the product header in tab order, not to a fixed
        ' control.
        _UC_Movimento_Prod_Serv.UC_Movimento_Prod_Serv_Cabecalho.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))


    End Sub

    Private Sub ShowProdServTab()

        'Aumenta a Aba dos itens e joga o foco para o primeiro produto
        Aumentar_Aba(Abas_Movimento.Prod_Serv, True)
        _UC_Movimento_Prod_Serv.UC_Movimento_Prod_Serv_Cabecalho.Busca_ProdServ.Focus()

    End Sub

    Private Sub SetItemUnitPrice(ByVal Valor As Decimal)

        Controlador_Movimento.Controlador_Itens.Linha.Preco_Unitario = Valor
        ' Besides setting the value, the current item line is flagged as having a changed price.
        Controlador_Movimento.Controlador_Itens.Linha.Alterou_Preco = True

    End Sub

    Private Shared Function CastToSaidaItem(Mov As Object) As Movimento_Item_Saida
        Return CType(Mov, Movimento_Item_Saida)
    End Function

    Private Shared Function GetSaidaProdServOrder(Mov As Movimento_Item_Saida) As Integer
        Return Mov.Linha_Banco_Dados.Ordem_Prod_Serv
    End Function

    Private Shared Function GetProdServOrder(Prod_Serv As Prod_Serv) As Integer
        Return Prod_Serv.Ordem
    End Function

    ''' <summary>
    ''' The first argument is not read; the product's currency order is returned for the pair.
    ''' </summary>
    Private Shared Function GetProdServCurrencyOrder(Mov As Movimento_Item_Saida, Prod_Serv As Prod_Serv) As Integer
        Return Prod_Serv.Ordem_Moeda
    End Function

#Region " Transforma Orcamento e Pedido de Venda"

    ''' <summary>
    ''' Execute a transformação de um determinado pedido de venda ou orçamento.
    ''' </summary>
    ''' <param name="Operacao"></param>
    ''' <remarks></remarks>
    Private Async Sub StartTransformOrcamentoAsync(Operacao As Operacoes)

        ' A Nothing operation ends the routine with no transform and no reload.
        If Operacao Is Nothing Then Return

        If Await Executa_Transforma_Orcamento_Pedido_Saida(Operacao) Then
            ' By now Linha holds the newly written sale, so this reloads the screen on the new
            ' record, not on the deleted quote.
            Controlador_Movimento.Selecionar(Controlador_Movimento.Linha.Ordem)
        End If


    End Sub

    ''' <summary>
    ''' Transforms the quote or sales order into a sale of the operation given: the copy is written
    ''' and then the quote or order deleted. True when done; otherwise says why.
    ''' </summary>
    Private Async Function Executa_Transforma_Orcamento_Pedido_Saida(Operacao As Operacoes) As Task(Of Boolean)
        ' The source order has to be captured first, because the copy and the save replace the
        ' controller's Linha with the new sale.
        Dim Ordem_Origem = Controlador_Movimento.Linha.Ordem
        Dim Status = Await Controlador_Movimento.Efetua_Copia_Saida(Operacao, True, False)
        ' A non-Nothing status means the copy failed. Its message is shown and nothing is written
        ' or deleted.
        If Status IsNot Nothing Then
            Exibir_Dialogo("Atenção", Status.Mensagem, Retorna_Objeto_Foco_Aba_Atual())
            Return False
        End If
        Controlador_Movimento.Gravar_Linha()
        ' An order of 0 after the save means no record was written. The quote or order is then
        ' kept, and the routine returns False without a message.
        If Controlador_Movimento.Linha.Ordem = 0 Then Return False
        ' A separate controller finds and deletes the source, so the screen's controller keeps the
        ' new sale loaded.
        Dim Controlador_Origem As New Classe_Movimento_Saida_Tela_Saida(True)
        ' If the source cannot be found, nothing is deleted, but the transform is still logged and
        ' reported as done.
        If Controlador_Origem.Acha1(CLng(Ordem_Origem)) Then Controlador_Origem.Apagar_Linha()
        Grava_Log_V2(S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Transformar, "Transformou em " & Operacao.Codigo & " - " & Operacao.Nome, False, False)
        Return True
    End Function

    Private Sub HandleTransformOrcamento(Operacao As Operacoes)

        ' Only a chosen operation is passed on to the transform.
        If Operacao Is Nothing Then Return

        Executa_Transforma_Orcamento_Saida(Operacao)

    End Sub

    Private Sub FocusCurrentTab()

        Retorna_Objeto_Foco_Aba_Atual().Focus()

    End Sub

    ''' <summary>
    ''' Mantem o orçamento e coloca em aberto cria nova movimentação com a operação informada
    ''' </summary>
    ''' <param name="Operacao"></param>
    ''' <remarks></remarks>
    Private Sub HandleMantemOrcamentoCriaVenda(Operacao As Operacoes)

        If Operacao Is Nothing Then Return

        ' The log entry is written before the copy runs, whatever the result of the copy.
        Grava_Log_V2(S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Transformar, "Manteve Orçamento e criou nova operacao. " & Operacao.Codigo & " - " & Operacao.Nome, False, False)
        Executa_Mantem_Orcamento_Cria_Venda(Operacao)


    End Sub


    Private Sub FocusCurrentTabAfterSave()

        Retorna_Objeto_Foco_Aba_Atual().Focus()

    End Sub

#End Region

#Region "Controladora de Tela de Busca"

    Private Sub OnSearchClosed(Cancelado As Boolean, Entidade_Selecionada As View_Movimento_Pesquisa)

        ' The search flag is cleared on every close, including a cancelled one.
        Buscando_Movimento = False

        If Not Cancelado Then

            If Entidade_Selecionada Is Nothing Then Return

            ' In item-import mode, the chosen movement's items and client or supplier are imported
            ' into the current movement instead of opening it.
            If _Tela_Busca_Simples.Controlador.Busca_Importacao_Itens Then

                Importar_Itens_Saida(_Tela_Busca_Simples.Controlador.Controlador_Itens.Lista_Tipo, _Tela_Busca_Simples.Controlador.Controlador_Cli_For.Linha)

            Else

                ' The checker is paused during the load, so filling the fields from the selected
                ' movement is not taken as a change.
                _DChecker_Dados_Nota_Consumidor.Pausado = True
                Selecionar(Entidade_Selecionada.Ordem)
                ' The movement is read by now: what it shows becomes the saved values, and the note's data can be changed and written.
                _DChecker_Dados_Nota_Consumidor.Start()

            End If

        End If

    End Sub

#End Region

    Private Shared Function MatchesProdServType(F As Movimento_Item) As Boolean
        ' True when the item's stored type equals the code of the service product type.
        Return F.Linha_Banco_Dados.Tipo = JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Tipos_Prod_Serv.Servico)
    End Function

    Private Shared Function ToOrderText(F As Integer) As String
        Return F.ToString()
    End Function

    ''' <summary>
    ''' Cast and order-key pair for financial account entries, usable as a Select and OrderBy chain
    ''' over an untyped list.
    ''' </summary>
    Private Shared Function CastToFinanceiroContas(i As Object) As IFinanceiro_Contas
        Return CType(i, IFinanceiro_Contas)
    End Function

    Private Shared Function GetFinanceiroContasOrder(i As IFinanceiro_Contas) As Integer
        Return i.Ordem
    End Function

    Private Shared Function CastToFinanceiroContasKey(i As Object) As IFinanceiro_Contas
        Return CType(i, IFinanceiro_Contas)
    End Function

    Private Shared Function GetFinanceiroContasOrderKey(i As IFinanceiro_Contas) As Integer
        Return i.Ordem
    End Function

#Region "Entrega de Itens"

    Private Sub NotifyDeliveryCancelled()

        Exibir_Dialogo("Atenção", "A entrega de itens foi cancelada.", Retorna_Objeto_Foco_Aba_Atual(), False, Nothing)
        ' The cancellation is both shown to the user and logged.
        Grava_Log_V2(S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Transformar, "A entrega de itens foi cancelada.", True, True)
    End Sub


    Private Sub OnDeliveryCompleted(Ordem_Novo_Movimento As Integer)

        ' The screen moves to the movement created by the delivery before the log entry is
        ' written.
        Selecionar(Ordem_Novo_Movimento)
        Grava_Log_V2(S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Transformar, "Concluiu Entrega de Itens do Pedido de Venda", True, True)

    End Sub

#End Region

    Private Sub ResetToNewRecord()

        Novo_Base()

    End Sub

#End Region

#Region " Arquivos de Layoutzinho "

    Private Function IsLayoutGravar(F As Layout_Impressao) As Boolean
        ' True for the layout whose order matches the one configured as the fixed layout for
        ' saving.
        Return F.Ordem = Controlador_Movimento.Configuracoes_Movimento.ORDEM_LAYOUT_FIXO_GRAVAR
    End Function

    Private Function IsLayoutReceber(F As Layout_Impressao) As Boolean
        ' True for the layout whose order matches the one configured as the fixed layout for
        ' receiving.
        Return F.Ordem = Controlador_Movimento.Configuracoes_Movimento.ORDEM_LAYOUT_FIXO_RECEBER
    End Function

    ''' <summary>
    ''' The asynchronous call's arguments are not used; the routine only runs the focus-or-print
    ''' step.
    ''' </summary>
    Private Sub InvokeAsyncCallback(Argumentos As JaltaRio_Funcoes.Chamadas_Assincronas_Args)
        Dim Callback As New UiCallback(AddressOf PrintTicketOrFocus)
        Callback.Invoke()
    End Sub

    Private Sub PrintTicketOrFocus()

        Dim Controle As Control
        ' The financial state chooses which fixed-ticket setting applies: the receipt setting when
        ' effectivated, the save setting otherwise.
        Dim Efetivado As Boolean = Controlador_Movimento.Linha.Efetivado_Financeiro

        'Com um layout fixo para o recebimento ou para a gravação, o foco não é alterado aqui
        If Efetivado AndAlso Controlador_Movimento.Configuracoes_Movimento.IMPRIME_TICKET_RECEBER_FIXO Then
            Return
        End If

        ' Example: not effectivated and only IMPRIME_TICKET_RECEBER_FIXO set, so neither return
        ' applies and focus moves.
        If Not Efetivado AndAlso Controlador_Movimento.Configuracoes_Movimento.IMPRIME_TICKET_GRAVAR_FIXO Then
            Return
        End If

        Controle = Retorna_Objeto_Foco_Aba_Atual()

        If Controle IsNot Nothing Then
            Controle.Focus()
        Else
            ' With no control for the current tab, focus moves to the next element of the screen
            ' instead.
            Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
        End If

    End Sub

#End Region

    ''' <summary>
    ''' Wraps an Action so it can be run later through Invoke2. Callback must be assigned before
    ''' Invoke2 is called.
    ''' </summary>
    Friend Class ActionInvoker
        Public Callback As Action

        Public Sub Invoke2()
            Callback.Invoke()
        End Sub
    End Class

    ''' <summary>
    ''' Owner and Liberacao must be set before OnClick runs, because the check reads both.
    ''' </summary>
    Friend Class PermissionCheckHandler
        Public Liberacao As ReceiptPaymentScreen
        Public Owner As Tela_Movimento_Saida

        Public Sub OnClick(Sender As Object, e As RoutedEventArgs)
            Dim Callback As New UiCallback(AddressOf CheckFormasPagamentoPermission)
            Callback.Invoke()
        End Sub

        Public Sub CheckFormasPagamentoPermission()

            ' The permission call here gets True and a message, unlike the calls in
            ' UpdateReceiptFieldsAccess. When it fails, the dialog's focus goes to the button that
            ' releases payment-form changes.
            If Not Owner.Controlador_Movimento.Permissoes_Movimento.VENDAS_PODE_GRAVAR_FORMA_PAGTO(True, "O funcionário '" & S9_Ambiente.Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para alterar formas de pagamento.") Then
                Owner.Exibir_Dialogo("Atenção", "O funcionário '" & S9_Ambiente.Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para alterar formas de pagamento.", Liberacao.Liberar_Alterar_Formas_Pgto, False, Nothing)
            End If

            ' These three checks run whether or not the permission was granted.
            Owner.Verificar_Permissao_Acesso_Formas_Pagamento()
            Owner.Validar_Configuracoes_Financeiro_Cli_For()
            Owner.Validar_Configuracoes_Financeiro_Tabela_Preco()

        End Sub
    End Class

    ''' <summary>
    ''' The step a guard runs on the sale's controller once its check passes.
    ''' </summary>
    Friend Delegate Sub MovimentoControllerAction(Of T)(Controlador As T)

    ''' <summary>
    ''' Owner, ContinueAction and AfterAction must all be set first. Each public method calls
    ''' through them.
    ''' </summary>
    Friend Class CashWithdrawalGuard
        Public AfterAction As UiCallback
        Public Corporate As Boolean
        Public ContinueAction As MovimentoControllerAction(Of Classe_Movimento_Saida_Tela_Saida)
        Public Owner As Tela_Movimento_Saida

        Public Sub CheckWithdrawalLimit()

            ' The limit warning is used only when the guard is flagged Corporate and corporate
            ' security is enabled. In that case ContinueAction is handed to the dialog as a
            ' callback and does not run here.
            If Corporate AndAlso S9_Ambiente.Ambiente.Seguranca.Habilita_Corporate Then
                ' The till's detail value names the till in the warning.
                Dim Caixa As String = CStr(Owner.Controlador_Movimento.Controlador_Formas_Recebimento_Pagamento.Detalhe_Caixa.Valor_Detalhe)

                S9_Funcoes.Dialogo.Exibir(Owner.Tela_Raiz, Owner.Tela_Em_Si, "Atenção", String.Format("O caixa '{0}' atingiu o limite para sangria.", Caixa), Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Normal, Nothing, Nothing, AddressOf ContinueWithdrawal, "", TextAlignment.Center, False, True, False)
                Return
            End If

            ' Without the corporate case, the continuation runs at once on the screen's
            ' controller.
            ContinueAction.Invoke(Owner.Controlador_Movimento)

        End Sub

        Public Sub ContinueWithdrawal()
            ContinueAction.Invoke(Owner.Controlador_Movimento)
        End Sub

        Public Sub ShowReceipt()

            Dim Contexto As ReceiptWindowContext
            Dim Contas As ObservableCollection(Of IFinanceiro_Contas)
            Dim Controlador_Contas As Classe_Financeiro_Contas_Manutencao_v2
            Dim Recibo As Classe_Financeiro_Recibos
            Dim Tela_Recibo As Tela_Financeiro_Recibo

            Try
                Contexto = New ReceiptWindowContext()
                Contexto.Parent = Me

                ' A new controller for receivables from the sales screen is loaded on the sale's
                ' financial record, using the sale's payment forms.
                Controlador_Contas = New Classe_Financeiro_Contas_Manutencao_v2(S9_Ambiente.Enumerador.Financeiro.Pagar_Receber.Receber, S9_Ambiente.Enumerador.Financeiro.Tela_De_Origem.Vendas)
                Controlador_Contas.Formas_Recebimento_Pagamento = Owner.Controlador_Movimento.Controlador_Formas_Recebimento_Pagamento
                Controlador_Contas.Acha1(Owner.Controlador_Movimento.Linha.Ordem_Financeiro, False)
                Controlador_Contas.Inicia_Lista_Editavel(Nothing)

                ' Only entries whose parent is the sale's financial record are put on the receipt.
                Contas = JaltaRio_Funcoes.Observable.ToObservableCollection(Of IFinanceiro_Contas)(Controlador_Contas.Contexto_Lista.Set(Of Financeiro_Contas)().Where(Function(Item) Item.Ordem_Pai = Owner.Controlador_Movimento.Linha.Ordem_Financeiro).ToList())

                Recibo = Controlador_Contas.Gerar_Recibo(Contas, False, False, False)

                ' Whether the receipt's details can be edited comes from the sales configuration.
                Tela_Recibo = New Tela_Financeiro_Recibo(S9_Ambiente.Enumerador.Financeiro.Tela_De_Origem.Vendas, False, Owner.Controlador_Movimento.Configuracoes_Movimento.PERMITE_ALTERAR_INFORMACOES_RECIBO, False, False, Recibo, False)

                ' A borderless, transparent window the size of the receipt screen holds the
                ' screen, so only the receipt's own layout shows.
                Contexto.ReceiptWindow = New Window()
                Contexto.ReceiptWindow.Background = Brushes.Transparent
                Contexto.ReceiptWindow.AllowsTransparency = True
                Contexto.ReceiptWindow.Content = Tela_Recibo
                Contexto.ReceiptWindow.Height = Tela_Recibo.Height
                Contexto.ReceiptWindow.Width = Tela_Recibo.Width
                Contexto.ReceiptWindow.ResizeMode = ResizeMode.NoResize
                Contexto.ReceiptWindow.WindowStyle = WindowStyle.None

                ' When the receipt screen reports it closed, the window is closed and AfterAction
                ' runs.
                AddHandler Tela_Recibo.Fechou_Tela, AddressOf Contexto.CloseReceiptWindow

                ' ShowDialog blocks until the window is closed.
                Contexto.ReceiptWindow.ShowDialog()

            Catch Erro As Exception

                ' On any failure the error is shown, and CancelReceipt is its callback, so
                ' AfterAction can still run after an error.
                S9_Funcoes.Dialogo.Exibir(Owner.Tela_Raiz, Owner.Tela_Em_Si, "Erro", Erro.Message, Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Normal, Nothing, Nothing, AddressOf CancelReceipt, "", TextAlignment.Center, False, True, False)

            End Try

        End Sub

        Public Sub CancelReceipt()
            AfterAction.Invoke()
        End Sub

        ''' <summary>
        ''' Links the window to the guard, so the close handler can reach both the window and
        ''' AfterAction.
        ''' </summary>
        Friend Class ReceiptWindowContext
            Public ReceiptWindow As Window
            Public Parent As CashWithdrawalGuard

            Public Sub CloseReceiptWindow()
                ReceiptWindow.Close()
                Parent.AfterAction.Invoke()
            End Sub
        End Class
    End Class

    Friend Class CliForOrdemFilter
        Public Order As Integer
    End Class

    ''' <summary>
    ''' Each predicate compares a note's model with one of three stored model codes. Each code has
    ''' two predicates that give the same result.
    ''' </summary>
    Friend Class DocumentosFiscaisFilter
        Public ModelPrimary As String
        Public ModelSecondary As String
        Public ModelTertiary As String

        Public Function IsTertiaryModel(F As Movimento_Documentos_Fiscais) As Boolean
            Return F.Modelo = ModelTertiary
        End Function

        Public Function IsTertiaryModelCheck(F As Movimento_Documentos_Fiscais) As Boolean
            Return F.Modelo = ModelTertiary
        End Function

        Public Function IsSecondaryModel(F As Movimento_Documentos_Fiscais) As Boolean
            Return F.Modelo = ModelSecondary
        End Function

        Public Function IsSecondaryModelCheck(F As Movimento_Documentos_Fiscais) As Boolean
            Return F.Modelo = ModelSecondary
        End Function

        Public Function IsPrimaryModel(F As Movimento_Documentos_Fiscais) As Boolean
            Return F.Modelo = ModelPrimary
        End Function

        Public Function IsPrimaryModelCheck(F As Movimento_Documentos_Fiscais) As Boolean
            Return F.Modelo = ModelPrimary
        End Function
    End Class

    Friend Class NoteAuthorizationFilter
        Public AuthorizedModels As String()
        Public ExtraText As String
        Public ExtraModels As String()

        Public Function IsAuthorizedNote(Data_Nota As Movimento_Documentos_Fiscais) As Boolean
            ' And evaluates both sides. True only when the model is in AuthorizedModels and the
            ' authorization protocol is not blank. Example: a listed model with protocol "" gives
            ' False.
            Return AuthorizedModels.Contains(Data_Nota.Modelo) And Not String.IsNullOrWhiteSpace(Data_Nota.Protocolo_Autorizacao)
        End Function
    End Class

    Friend Class ItemIdsContainer
        Public Values As IEnumerable(Of Integer)
    End Class

    Partial Friend Class CopiaSaidaHolder
    End Class

End Class
