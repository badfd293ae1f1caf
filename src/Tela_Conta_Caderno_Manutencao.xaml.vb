' A docked WPF screen for settling notebook-account entries, with the controller as its
' DataContext and holder of all shared state: settings, settlement type, selected rows and payment
' data. Construction opens the search screen at once. The controller's search-completed event
' hides the wait spinner and warns when nothing matched. The chosen settlement type sets how many
' grid rows can be selected. Receiving validates through the controller, then opens a payment
' screen; its confirmation saves asynchronously, logs, shows a receipt, and closing the receipt
' searches again.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao
Imports S9_Funcoes
Imports S9_Utilitarios_Dados

Public Class Tela_Conta_Caderno_Manutencao
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

#Region "Variáveis"

    ''' <summary>
    ''' Screen identifier used by F1 to open the matching help.
    ''' </summary>
    Private _Tela_Enum As Enumerador.Tela_Origem_Logs = Enumerador.Tela_Origem_Logs.Manutencao_Conta_Caderno
    Public Readonly Property Tela_Enum As Enumerador.Tela_Origem_Logs
        Get
            Return _Tela_Enum
        End Get
    End Property

    ''' <summary>
    ''' Built for the receivable side and the account-maintenance origin; every handler below reads
    ''' or changes its state.
    ''' </summary>
    Public ReadOnly Controlador As New Classe_Financeiro_Conta_Caderno_Manutencao_v2(Enumerador.Financeiro.Pagar_Receber.Receber, Enumerador.Financeiro.Tela_De_Origem.Manutencao_Contas)
    ''' <summary>
    ''' The search screen receives this screen so it can reach the controller; one instance is
    ''' reused by every search.
    ''' </summary>
    Private ReadOnly _Tela_Busca As New Tela_Conta_Caderno_Manutencao_Buscas(Me)
    ''' <summary>
    ''' Declared WithEvents so the Cancelou/Confirmou handlers follow each new payment screen
    ''' assigned in Chamar_Tela_Recebimento.
    ''' </summary>
    Protected WithEvents _Formas_Recebimento As ReceiptPaymentScreen
    ''' <summary>
    ''' One spinner instance is shown and hidden by Exibir_Espera_Circular/Ocultar_Espera_Circular
    ''' around searches and saves.
    ''' </summary>
    Private ReadOnly _Espera_Circular As New Espera_Circular

#End Region

#Region "Form Padrão"

    Public Sub New()
        InitializeComponent()

        ' Subscribed before B_Buscar_Click so the completion of the first search is handled.
        AddHandler Controlador.Pesquisa_Concluida, AddressOf _Controlador_Pesquisa_Concluida

        ' Bindings on the screen resolve against the controller from here on.
        Me.DataContext = Controlador

        B_Buscar_Click()

        ' The same rule is applied again when the configuration screen closes, so the column
        ' follows the stored setting.
        Complemento_Produto.Visibility = If(Controlador.Configuracoes.EXIBE_COLUNA_COMPLEMENTO_PRODUTO = True, Visibility.Visible, Visibility.Collapsed)
    End Sub
    Private Sub Tela_Conta_Caderno_Manutencao_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' A zero ORDEM setting means none is stored, so the default level-3 account comes from the
        ' code read out of the default revenue/expense setting; Val turns text that is not numeric
        ' into 0.
        If Controlador.Configuracoes.ORDEM_PLANO_CONTAS3_PADRAO_RECDESP = 0 Then
            Controlador.Detalhe_Plano_Contas3.Valor_Salvar = Val(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Controlador.Configuracoes.Plano_Contas_Receita_Despesa_Padrao))
        Else
            Controlador.Detalhe_Plano_Contas3.Valor_Salvar = Controlador.Configuracoes.ORDEM_PLANO_CONTAS3_PADRAO_RECDESP
        End If

    End Sub
    Private Sub _Controlador_Pesquisa_Concluida(sender As Object, e As JaltaRio_Classe_Dados.Pesquisa_ConcluidaEventArgs)
        ' Marked handled, then the UI work is queued on the screen's dispatcher, the thread that
        ' owns the controls.
        e.Handled = True
        Dispatcher.BeginInvoke(
            Sub()
                ' The spinner is always hidden; the no-records dialog is only passed as the hide
                ' callback when Total_Registros is 0, and it returns focus to B_Buscar.
                Ocultar_Espera_Circular(Sub() If e.Total_Registros = 0 Then Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Mensagem_Nenhum_Registro_Encontrado, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, B_Buscar, Nothing, "", TextAlignment.Center, False, True, False))
            End Sub)
    End Sub
    Private Sub Sequencia_Botao_Click(Sender As Object, e As JaltaRioControls.Botao_Clicado_EventArgs)
        With CType(e.Item, View_Financeiro_Contas_Busca_Conta_Caderno)
            ' Only the button column headed "Sequência" reacts; other button columns fall through
            ' with no action.
            If CType(e.Coluna, JaltaRioControls.JaltaRioDataGridColuna_Botao).Header = "Sequência" Then
                ' A row with either a movement sequence or a sequence code greater than zero has a
                ' linked movement to open; otherwise the message below is shown.
                If .Sequencia_Movimento_Conta_Caderno > 0 OrElse .Codigo_Sequencia > 0 Then

                    Dim Link_Movimento As New Tela_Link_Movimento(.Ordem, True, True)

                    Modulo_Animacoes.Exibir_Tela(Link_Movimento, Me.Tela_Raiz, Me.Tela_Em_Si, True, 300, 0, True, Sub() Link_Movimento.MoveFocus(New System.Windows.Input.TraversalRequest(Input.FocusNavigationDirection.Next)), Nothing, True, Nothing)
                    ' Focus returns to the search button once the link screen closes.
                    AddHandler Link_Movimento.Fechou_Tela, Sub() B_Buscar.Focus()
                Else
                    Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção",
                                   "Esta Conta Caderno foi lançada manualmente e não possui saída.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, B_Buscar, Nothing, "", TextAlignment.Center, False, True, False)
                    Exit Sub
                End If
            End If
        End With

    End Sub
    Private Sub Menu_Opcoes_Conta_Cliente_Click(sender As Object, e As RoutedEventArgs)
        ' Only the configuration menu entry is handled; any other entry is ignored.
        Dim Menu As String = Funcoes.Menus.Retorna_Menu_Clicado(e.OriginalSource)

        Select Case Menu
            Case "MENU_CONFIGURAR_TELA"
                ' Access is decided by the MANUTENCAO_CONTA_CLIENTE permission flag.
                If Classe_Permissoes_Telas_Configuracao.MANUTENCAO_CONTA_CLIENTE = False Then
                    Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para abrir a tela de configurações.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, B_Buscar, Nothing, "", TextAlignment.Center, False, True, False)
                    Exit Sub
                Else
                    Dim UC_Configuracao As Object = Tipo_Baixas
                    Select Case Controlador.Tipo_Baixa
                        Case Enumerador.Financeiro.Tipo_Baixa_Conta_Caderno.Desconto, Enumerador.Financeiro.Tipo_Baixa_Conta_Caderno.Acrescimo
                            UC_Configuracao = Text_Valor_Baixar
                        Case Enumerador.Financeiro.Tipo_Baixa_Conta_Caderno.Recebimento, Enumerador.Financeiro.Tipo_Baixa_Conta_Caderno.Saida_Conta_Caderno
                            UC_Configuracao = Plano_Contas3_Busca
                        Case Enumerador.Financeiro.Tipo_Baixa_Conta_Caderno.Sangria_Valor_Cliente_Nao_Recebeu
                            UC_Configuracao = Text_Qtde_Baixada
                    End Select
                    ' The configuration screen edits the controller's own settings object, so on
                    ' close the column visibility is recomputed from it.
                    Dim UC_Manutencao_Configuracao As New UC_Financeiro_Configuracao_Manutencao_Cliente_Caderno(Controlador.Configuracoes)

                    AddHandler UC_Manutencao_Configuracao.Fechou,
                        Sub()
                            Me.MoveFocus(New System.Windows.Input.TraversalRequest(Input.FocusNavigationDirection.Next))
                            Complemento_Produto.Visibility = If(Controlador.Configuracoes.EXIBE_COLUNA_COMPLEMENTO_PRODUTO = True, Visibility.Visible, Visibility.Collapsed)
                        End Sub

                    Util.Log.Escrever(Util.Log.Enum.Modulo.Financeiro, Util.Log.Enum.Telas.Manutencao_Contas_Caderno, Util.Log.Enum.Acao_BASICO.Configurando_Tela)
                    Modulo_Animacoes.Exibir_Tela(UC_Manutencao_Configuracao, Me.Tela_Raiz, Me.Tela_Em_Si, True, 300, 0, True, Sub() UC_Manutencao_Configuracao.MoveFocus(New System.Windows.Input.TraversalRequest(Input.FocusNavigationDirection.Next)), Nothing, True, Nothing)
                End If
        End Select
    End Sub
    Private Sub DataGrid_Resultados_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles DataGrid_Resultados.SelectionChanged
        ' Converts the untyped SelectedItems into a typed list that the controller uses for
        ' saving, logging and the receipt; selecting three rows gives a three-item list.
        Controlador.Lista_Selecionados = (From Item In DataGrid_Resultados.SelectedItems Select CType(Item, View_Financeiro_Contas_Busca_Conta_Caderno)).ToList ' Mudar o tipo de array de Objeto para Itens da Lista
    End Sub
    Private Sub Tipo_Baixas_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles Tipo_Baixas.SelectionChanged

        ' Refreshes the combo's SelectedValue from its binding source before
        ' Controlador.Tipo_Baixa is read below.
        Tipo_Baixas.GetBindingExpression(Selector.SelectedValueProperty).UpdateTarget()

        ' Only Saida_Conta_Caderno allows selecting several rows; every other type works on one
        ' row.
        If Controlador.Tipo_Baixa = Enumerador.Financeiro.Tipo_Baixa_Conta_Caderno.Saida_Conta_Caderno Then
            DataGrid_Resultados.SelectionMode = DataGridSelectionMode.Extended
        Else
            ' With more than one row selected the selection is cleared before switching to single
            ' mode, so no extra rows carry over.
            If DataGrid_Resultados.SelectedItems.Count > 1 Then
                DataGrid_Resultados.SelectedItems.Clear()
            End If
            DataGrid_Resultados.SelectionMode = DataGridSelectionMode.Single
        End If

        ' With an empty grid there is nothing to select and the error messages are left untouched.
        If DataGrid_Resultados.Items.Count = 0 Then Exit Sub

        If DataGrid_Resultados.SelectedItem Is Nothing Then
            ' Recebimento and Saida_Conta_Caderno need a row, so with no selection the first row
            ' is selected.
            If {Enumerador.Financeiro.Tipo_Baixa_Conta_Caderno.Saida_Conta_Caderno,
                Enumerador.Financeiro.Tipo_Baixa_Conta_Caderno.Recebimento}.Contains(Controlador.Tipo_Baixa) Then

                DataGrid_Resultados.SelectedIndex = 0
            End If
        End If

        ' Clears the field error messages left by an earlier failed validation, since they may not
        ' fit the new type.
        Limpa_Mensagens_Erro(Me)
    End Sub
    ''' <summary>
    ''' Also called by the constructor and by F11; the search screen is shown over this screen.
    ''' </summary>
    Private Sub B_Buscar_Click() Handles B_Buscar.Click
        Modulo_Animacoes.Exibir_Tela(_Tela_Busca, Me.Tela_Raiz, Me.Tela_Em_Si, True, 300, 0, True,
                                     Nothing, Nothing, True,
                                     _Tela_Busca.Cliente_Busca)
    End Sub
    Private Sub B_Receber_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles B_Receber.Click
        Chamar_Tela_Recebimento()
    End Sub
    Private Sub B_Cancelar_Click() Handles B_Cancelar.Click
        ' Clears the controller's result list and then the error messages, leaving focus on the
        ' type selector.
        Controlador.Limpa_Lista()

        Limpa_Mensagens_Erro(Me)
        Tipo_Baixas.Focus()
    End Sub
    Private Sub Plano_Contas3_Busca_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Plano_Contas3_Busca.Clicou_Lupa
        ' Opens the level-3 account lookup seeded with the box's current text, with B_Receber and
        ' the box passed to the lookup.
        Controlador.Detalhe_Plano_Contas3.Selecionar(Me.Tela_Raiz, Me.Tela_Em_Si, "Planos de Contas Nível 3 - Busca", B_Receber, Nothing, Me.Plano_Contas3_Busca.Text, Nothing, Nothing, Nothing, "Nome", Nothing, Nothing,, Me.Plano_Contas3_Busca)
    End Sub

#End Region

#Region "Teclado"

    Private Sub Tela_Manutencao_Conta_Caderno_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        ' Set first and undone in Case Else, so only F1, F2, F11 and Escape are consumed and other
        ' keys still reach the controls.
        e.Handled = True
        Select Case e.Key
            Case Input.Key.F1
                Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)

            Case Input.Key.F2
                ' F2 and F11 act only when their button is visible and enabled, matching what a
                ' click would allow.
                If B_Receber.IsVisible AndAlso B_Receber.IsEnabled Then B_Receber_Click(sender, e)

            Case Input.Key.F11
                If B_Buscar.IsVisible AndAlso B_Buscar.IsEnabled Then B_Buscar_Click()

            Case Input.Key.Escape
                ' Escape closes the screen only while its control buttons are enabled.
                If Me.Botoes_Controle_Tela.IsEnabled Then Me.Botoes_Controle_Tela.Fechar()

            Case Else
                e.Handled = False
        End Select
    End Sub

#End Region

#Region "Formas_Recebimento"

    Private Sub _Formas_Recebimento_Cancelou() Handles _Formas_Recebimento.Cancelou
        ' Returns focus to B_Receber when payment is cancelled, so the user can retry.
        B_Receber.Focus()
    End Sub
    Private Sub _Formas_Recebimento_Confirmou() Handles _Formas_Recebimento.Confirmou
        Formas_Recebimento_Confirmou()
    End Sub
    Private Sub Chamar_Tela_Recebimento()
        ' Fallback focus target for the dialog when the error names no known field.
        Dim Controle_De_Exibicao As Control = B_Receber
        Dim Mensagem_Validacao As String = ""

        Try
            ' Validation throws typed exceptions whose Nome_Campo picks the field to mark below.
            Controlador.Validar_Linha()
            ' Cleared before Transfere_Configuracoes_Formas_Recebimento_Pagamento so the payment
            ' data is built fresh, then Preenche_Informacoes_Valor fills in the amounts.
            Me.Controlador.Formas_Recebimento_Pagamento = Nothing
            Controlador.Transfere_Configuracoes_Formas_Recebimento_Pagamento()
            Controlador.Preenche_Informacoes_Valor()

            ' A new payment screen is created on each call around the controller's freshly built
            ' payment object.
            Me._Formas_Recebimento = New ReceiptPaymentScreen(Me.Controlador.Formas_Recebimento_Pagamento, Nothing, Nothing)
            With Me._Formas_Recebimento
                .Exibe_Cabecalho = True
                .Exibe_Ajuste = True
                .Exibe_Desconto = True
                .Exibe_Plano_Contas = True
                .Permite_Resumo = False
                .Exibe_Aba_Especie = True
                .Exibe_Aba_Credito = True
                .Exibe_Grid_Data_Quitacao = False
                ' Customer cheques are turned off in the payment screen's own controller settings,
                ' not in this screen's settings.
                .Controlador.Configuracoes.Permite_Cheque_Cliente = False
                .Titulo_Simples_Aba_Credito = True
                .Mostrar_Botao_Divisao_Tabela = False
            End With
            Modulo_Animacoes.Exibir_Tela(Me._Formas_Recebimento, Me.Tela_Raiz, Me.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

        Catch x As Excecoes.Validacao.Campo_Obrigatorio_Branco
            Mensagem_Validacao = x.Message
            With x
                ' Each known field name both receives the message as its error and becomes the
                ' control focused after the dialog.
                Select Case .Nome_Campo
                    Case "Qtde. Baixada"
                        Controle_De_Exibicao = Text_Qtde_Baixada
                        Text_Qtde_Baixada.Mensagem_Erro = x.Message
                    Case "Valor a Baixar"
                        Controle_De_Exibicao = Text_Valor_Baixar
                        Text_Valor_Baixar.Mensagem_Erro = x.Message
                    Case "Plano de Contas 3"
                        Controle_De_Exibicao = Plano_Contas3_Busca
                        Plano_Contas3_Busca.Mensagem_Erro = x.Message
                End Select
            End With

        Catch x As Excecoes.Validacao.Campo_Incorreto
            Mensagem_Validacao = x.Message

            With x
                ' For an incorrect value only the quantity and amount fields are mapped; other
                ' names keep B_Receber as the focus target.
                Select Case .Nome_Campo
                    Case "Qtde. Baixada"
                        Controle_De_Exibicao = Text_Qtde_Baixada
                        Text_Qtde_Baixada.Mensagem_Erro = x.Message
                    Case "Valor a Baixar"
                        Controle_De_Exibicao = Text_Valor_Baixar
                        Text_Valor_Baixar.Mensagem_Erro = x.Message

                End Select
            End With

        Catch ex As Exception
            ' Any other failure is shown as-is, with focus going back to B_Receber.
            Mensagem_Validacao = ex.Message
        End Try

        ' An empty message means every step succeeded and the payment screen is already open.
        If Mensagem_Validacao <> "" Then Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", Mensagem_Validacao, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Controle_De_Exibicao, Nothing, "", TextAlignment.Center, False, True, False)
    End Sub
    ''' <summary>
    ''' Writes the settlement of the entries chosen with the payment confirmed (Gravar_Baixa), logs it and shows its
    ''' receipt; the entries are searched again when the receipt closes.
    ''' </summary>
    Private Async Sub Formas_Recebimento_Confirmou()
        ' The spinner covers the awaited save; on failure it is hidden with the error dialog as
        ' its callback and nothing is logged.
        Exibir_Espera_Circular()
        Dim Gravou As Boolean
        Try
            Gravou = Await Controlador.Gravar_Baixa()
        Catch ex As Exception
            Ocultar_Espera_Circular(Sub() Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", ex.Message))
            Exit Sub
        End Try
        Ocultar_Espera_Circular()

        ' Logging happens before the Gravou check, so it runs whenever Gravar_Baixa returns
        ' without throwing.
        Gravar_Log_Manutencao_V2()
        If Not Gravou Then Exit Sub
        ' The payment screen is hidden first, and the receipt opens from its hide callback;
        ' closing the receipt searches again and focuses B_Buscar.
        Modulo_Animacoes.Ocultar_Tela(Me._Formas_Recebimento, 300, 0, True,
                                      Sub() Abrir_Tela_Recibo(Sub()
                                                                  Controlador.Pesquisar(True, False)
                                                                  B_Buscar.Focus()
                                                              End Sub))
    End Sub
    Private Sub Gravar_Log_Manutencao_V2()
        Dim Log As String = ""
        Dim Valor_Formatado As String = ""
        ' Desconto and Acrescimo write one entry for the amount; Recebimento and
        ' Saida_Conta_Caderno write one entry per selected row; any other type logs nothing.
        Select Case Controlador.Tipo_Baixa
            Case Enumerador.Financeiro.Tipo_Baixa_Conta_Caderno.Desconto, Enumerador.Financeiro.Tipo_Baixa_Conta_Caderno.Acrescimo
                Log = "Baixou '{0}' no Valor de: {1}"
                ' Format uses the current culture, so 1234.5 becomes "1,234.50" under en-US.
                Valor_Formatado = Format(Controlador.Valor_Baixar, "###,###,##0.00")
                Log = String.Format(Log, JaltaRio_Funcoes.Ex_Enumeradores.Ler_Nome(Controlador.Tipo_Baixa), Valor_Formatado)

                Util.Log.Escrever(Util.Log.Enum.Modulo.Financeiro, Util.Log.Enum.Telas.Manutencao_Contas_Caderno, Util.Log.Enum.Acao_INTERMEDIARIO.Editar, Log)
            Case Enumerador.Financeiro.Tipo_Baixa_Conta_Caderno.Recebimento, Enumerador.Financeiro.Tipo_Baixa_Conta_Caderno.Saida_Conta_Caderno
                For Each item In Controlador.Lista_Selecionados
                    ' Sequence and description are added only when present, e.g. "Baixado.
                    ' Cliente: 12. Valor Pago: 50.00 (Ordem: 7)" for a row with neither.
                    Log = "Baixado. Cliente: " & item.Codigo_Cliente & If(item.Codigo_Sequencia > 0, ". Sequência: " & item.Codigo_Sequencia, "") & If(item.Descricao <> "", ". Descrição: " & item.Descricao, "") & ". Valor Pago: " & Format(If(Controlador.Lista_Selecionados.Count > 0, item.Valor_Total, Controlador.Valor_Baixar), "###,###,##0.00") & " (Ordem: " & item.Ordem & ")"
                    Util.Log.Escrever(Util.Log.Enum.Modulo.Financeiro, Util.Log.Enum.Telas.Manutencao_Contas_Caderno, Util.Log.Enum.Acao_INTERMEDIARIO.Editar, Log)
                Next
        End Select


    End Sub
    Private Sub Gravar_Log_Manutencao()
        Dim Log As String = "Baixou '{0}' no Valor de: {1}"
        Dim Valor As Decimal = Controlador.Valor_Baixar
        Log = String.Format(Log, JaltaRio_Funcoes.Ex_Enumeradores.Ler_Nome(Controlador.Tipo_Baixa), Valor)

        Funcoes_Util_Dados.Gravar_Log(Funcoes_Util_Dados.Modulo_Log.Mais_Telas_Dados, Enumerador.Tela_Origem_Logs.Manutencao_Conta_Caderno, Funcoes_Util_Dados.Tipo_Log.Editar, Funcoes_Util_Dados.Nivel_Log.Baixo, Log, 0, Convert.ToDouble(Valor), "", 0, 0, False)
    End Sub
    Private Sub Abrir_Tela_Recibo(Callback As System.Action)
        ' The PERMITE_ALTERAR_INFORMACOES maintenance setting decides whether the receipt may show
        ' account balances.
        Dim Liberado_Visualizar_Saldo_Contas As Boolean = Controlador.Configuracoes_Manutencao.PERMITE_ALTERAR_INFORMACOES
        Dim Incluir_Saldo_Futuro As Boolean = Controlador.Configuracoes_Manutencao.INCLUIR_SALDO_FUTURO
        Dim Lista As ObjectModel.ObservableCollection(Of IFinanceiro_Contas) = Controlador.Contas_Recibo()
        ' The receipt is built from the accounts the controller returns for it, with future
        ' balance included only when INCLUIR_SALDO_FUTURO is set.
        Dim Recibo = Controlador.Gerar_Recibo(Lista, Incluir_Saldo_Futuro, False, False)
        Dim tela_recibo As New Tela_Financeiro_Recibo(Controlador.Tela_Origem, False, Liberado_Visualizar_Saldo_Contas, False, False, Recibo, False)
        ' The callback is tied to Unloaded, so it runs when the receipt leaves the visual tree,
        ' whichever way it is closed.
        AddHandler tela_recibo.Unloaded, Sub() Callback()
        Try
            Modulo_Animacoes.Exibir_Tela(tela_recibo, Me.Tela_Raiz, Me.Tela_Em_Si, True, 300, 0, True, Sub() tela_recibo.B_Imprimir_Padrao.Focus(), Nothing, True, Nothing)
        Catch ex As Exception
            ' If showing the receipt fails, the error dialog runs the callback on close, so the
            ' search still runs again.
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Nothing, Sub() Callback(), "", TextAlignment.Center, False, True, False)
        End Try

    End Sub

#Region "Espera Circular"

    Public Sub Exibir_Espera_Circular()

        ' Shown over this screen; every save and search path pairs it with
        ' Ocultar_Espera_Circular.
        Modulo_Animacoes.Exibir_Tela(_Espera_Circular, Me.Tela_Raiz, Me.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

    End Sub

    Public Sub Ocultar_Espera_Circular(Optional Callback As Animacoes.Opacidade_CallBack = Nothing)

        ' Callers pass follow-up dialogs as the callback, so they are raised by the hide call
        ' rather than while the spinner is still up.
        Modulo_Animacoes.Ocultar_Tela(_Espera_Circular, 300, 0, True, Callback, False, Nothing)

    End Sub

#End Region

#End Region

End Class
