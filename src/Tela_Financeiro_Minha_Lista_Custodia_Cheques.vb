Imports System.Collections.ObjectModel

Partial Public Class Tela_Financeiro_Minha_Lista_Custodia_Cheques
    Inherits Tela_Financeiro_Minha_Lista_Manutencao

#Region "Atributos"
    ''' <summary>
    ''' Declared WithEvents so the Handles clauses on _Tela_Desconto_Confirmou and
    ''' _Tela_Desconto_Cancelou attach to whichever instance Clicou_Executar_Acao assigns; each new
    ''' assignment moves the handlers to the new control.
    ''' </summary>
    Private WithEvents _Tela_Desconto As CustodyDiscountControl
    ''' <summary>
    ''' Typed reference to the controller given to the constructor, which also goes to the base as
    ''' its Controlador; fees, simulator, details and the custody call are all reached through this
    ''' field.
    ''' </summary>
    Private _Controlador_Dados As S9_Classes.Classe_Financeiro_Contas_Manutencao_Custodia_Cheques_v2
    ''' <summary>
    ''' Kept so Clicou_Help_Tela can tell whether a popup is still open; stays Nothing until the
    ''' first help click.
    ''' </summary>
    Private _helpPopup As Ajuda_Tela_Financeiro_Minha_Lista_Custodia_Cheques
#End Region

#Region "Propriedades"
    ''' <summary>
    ''' Public so the nested CustodyRunState can reach the custody call through its Owner.
    ''' </summary>
    Public Property Controlador_Dados() As S9_Classes.Classe_Financeiro_Contas_Manutencao_Custodia_Cheques_v2
        Get
            Return _Controlador_Dados
        End Get
        Set(ByVal value As S9_Classes.Classe_Financeiro_Contas_Manutencao_Custodia_Cheques_v2)
            _Controlador_Dados = value
        End Set
    End Property
    ''' <summary>
    ''' This and the two overrides below return fixed Portuguese wording about cheques for the base
    ''' screen's removal messages: 'a cheque' when nothing is selected, 'the selected cheque(s)' for
    ''' a selection, and 'of cheques' for clearing everything.
    ''' </summary>
    Public Overrides ReadOnly Property Parte_Frase_Remover_Sem_Itens As String
        Get
            Return "um cheque"
        End Get
    End Property
    Public Overrides ReadOnly Property Parte_Frase_Remover As String
        Get
            Return "o(s) cheque(s) selecionado(s)"
        End Get
    End Property
    Public Overrides ReadOnly Property Parte_Frase_Remover_Todos As String
        Get
            Return "de cheques"
        End Get
    End Property
#End Region

#Region "Construtores"
    Public Sub New(ByVal Controlador As S9_Classes.Classe_Financeiro_Contas_Manutencao_Custodia_Cheques_v2)
        ' The base receives the custody log origin, the same controller, the action caption and a
        ' search layout name; the last three arguments are passed as Nothing.
        MyBase.New(S9_Ambiente.Enumerador.Tela_Origem_Logs.FINANCEIRO_Custodiar,
                   Controlador,
                   "Custodiar",
                   "Minha_Lista_Busca_Custodia_Cheques",
                   Nothing,
                   Nothing,
                   Nothing)

        Titulo_Tela = "Custódia de Cheques"
        ' Both side panels are collapsed, so this screen shows neither the lateral My List control
        ' nor the other lateral control.
        UserControl_Lateral_Minha_Lista.Visibility = Windows.Visibility.Collapsed
        UserControl_Lateral.Visibility = Windows.Visibility.Collapsed
        Me.B_Apagar_Conta_Minha_Lista.ToolTip = "Remover cheque da lista"
        ' Assigned only after MyBase.New returns, so any base constructor work that runs earlier
        ' sees Controlador_Dados as Nothing.
        Controlador_Dados = Controlador
        Me.Mostra_Icone_Corporate = True
    End Sub
#End Region

#Region "Funções"
    ''' <summary>
    ''' Only the 'Devolvido' and 'Em Aberto' statuses stay allowed, matching the message shown when
    ''' Abertas_Ou_Devolvidas fails in Clicou_Executar_Acao; every other status, the card and
    ''' installment groupings and the renegotiated-only option are turned off.
    ''' </summary>
    Protected Overrides Sub Configurar_Filtro(ByVal Filtro_Busca As AccountsSearchScreen)
        Filtro_Busca.Permite_Devolvido = True
        Filtro_Busca.Permite_Em_Aberto = True
        Filtro_Busca.Permite_Descontado = False
        Filtro_Busca.Permite_Cancelado = False
        Filtro_Busca.Permite_Custodiado = False
        Filtro_Busca.Permite_Depositado = False
        Filtro_Busca.Permite_Descontado_Baixado = False
        Filtro_Busca.Permite_Forma_Grupo_Cartoes = False
        Filtro_Busca.Permite_Formas_Pagamento_Cartao_Credito = False
        Filtro_Busca.Permite_Quitado = False
        Filtro_Busca.Permite_Repassado = False
        Filtro_Busca.Permite_Somente_Renegociados = False
        Filtro_Busca.Permite_Forma_Grupo_Cartoes = False
        Filtro_Busca.Permite_Forma_Grupo_Parcelamentos = False

        '-----------------------------------------------------------------------------------------------------------------------------------------------------------
        ' Agencia / Bancos - [ MASTER ]
        '-----------------------------------------------------------------------------------------------------------------------------------------------------------
        If S9_Ambiente.Ambiente.Sistema.Instancia.Versao_ACP_Rodando = S9_Ambiente.Ambiente.Versao_Shop.Master Then
            ' In the Master shop version, branch and bank become required, the bank checkbox is
            ' locked, and the filter settings are set to always show with the bank check on.
            Filtro_Busca.Filial_Busca.Requerido = True
            Filtro_Busca.Check_Banco.IsEnabled = False
            Filtro_Busca.Banco_Busca.Requerido = True

            Filtro_Busca.Controlador.Pesquisa_Filtro.Controlador_Financeiro_Contas_Filtros_Configuracoes.Sempre_Mostrar = True
            Filtro_Busca.Controlador.Pesquisa_Filtro.Check_Banco = True
        End If
        '-----------------------------------------------------------------------------------------------------------------------------------------------------------
        ' Agencia / Bancos - [ MASTER ]
        '-----------------------------------------------------------------------------------------------------------------------------------------------------------
    End Sub

    ''' <summary>
    ''' Validation comes first and each failed check shows a small warning dialog and exits before
    ''' any controller value changes. Any exception in the block, including one from
    ''' Validar_Corporate, ends in the catch dialog showing its message.
    ''' </summary>
    Public Overrides Sub Clicou_Executar_Acao()
        Try
            Me.Controlador_Dados.Validar_Corporate()

            ' An empty selection is refused first, so every check below runs on at least one
            ' account.
            If MyBase.Controlador.Lista_Selecionados.Count = 0 Then
                S9_Funcoes.Dialogo.Exibir(Me.Tela_Raiz,
                                          Me.Tela_Em_Si,
                                          "Atenção",
                                          "Selecione ao menos um cheque para realizar a custódia.",
                                          Nothing,
                                          Nothing,
                                          False,
                                          "",
                                          S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno,
                                          Nothing,
                                          Me.B_Receber)
                Exit Sub
            End If

            '-----------------------------------------------------------------------------------------------------------------------------------------------------------
            ' Valida abertura do popup
            '-----------------------------------------------------------------------------------------------------------------------------------------------------------
            If Not S9_Classes.Classe_Financeiro_Contas_Manutencao_Desconto_Custodia_v2.Abertas_Ou_Devolvidas(MyBase.Controlador.Lista_Selecionados) Then
                ' Reached when Abertas_Ou_Devolvidas rejects the selection; the status rule is
                ' checked over the whole Lista_Selecionados before the type check.
                S9_Funcoes.Dialogo.Exibir(Me.Tela_Raiz,
                                          Me.Tela_Em_Si,
                                          "Atenção",
                                          "Selecione somente contas com a situação 'Em Aberto' ou 'Devolvido'.",
                                          Nothing,
                                          Nothing,
                                          False,
                                          "",
                                          S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno,
                                          Nothing,
                                          Me.B_Receber)
                Exit Sub
            End If

            ' Only when opened from the payables financial list must every selected account be a
            ' cheque; from other origins non-cheque types pass this step.
            If Me.Controlador_Dados.Tela_Origem = S9_Ambiente.Enumerador.Financeiro.Tela_De_Origem.FINANCEIRO_Minha_Lista_Contas_Pagar_Financeiro Then
                ' Counts selected accounts whose Tipo_Conta differs from the cheque code; one is
                ' enough to refuse, e.g. three cheques and one other type give 1 > 0.
                If MyBase.Controlador.Lista_Selecionados.Where(Function(F) F.Tipo_Conta <> JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Financeiro.Tipos_Conta.Cheque)).Count > 0 Then
                    S9_Funcoes.Dialogo.Exibir(Me.Tela_Raiz,
                                              Me.Tela_Em_Si,
                                              "Atenção",
                                              "Selecione somente contas do tipo 'Cheque'.",
                                              Nothing,
                                              Nothing,
                                              False,
                                              "",
                                              S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno,
                                              Nothing,
                                              Me.B_Receber)
                    Exit Sub
                End If
            End If

            ' The discount control starts from the selection total and a flat per-sheet fee, e.g.
            ' a TAXA_FOLHA_CHEQUE_CUSTODIA of 2.50 with 4 selected cheques gives a
            ' Valor_Taxa_Reais of 10.00.
            Me.Controlador_Dados.Valor_Total = MyBase.Controlador.Valor_Somatoria_Lista_Selecionados
            Me.Controlador_Dados.Valor_Taxa_Reais = Me.Controlador_Dados.Configuracoes_Manutencao.TAXA_FOLHA_CHEQUE_CUSTODIA * MyBase.Controlador.Lista_Selecionados.Count
            ' The custody maximum from the maintenance settings overwrites the maximum discount
            ' percentage held in the discount/custody settings.
            Me.Controlador_Dados.Configuracoes_Manutencao_Desconto_Custodia.PORCENTAGEM_MAXIMA_DESCONTO_CHEQUE = Me.Controlador_Dados.Configuracoes_Manutencao.MAXIMO_TAXA_CUSTODIA

            '-----------------------------------------------------------------------------------------------------------------------------------------------------------
            ' Calculos
            '-----------------------------------------------------------------------------------------------------------------------------------------------------------
            Me.Controlador_Dados.Simulador.Limpar_Propriedades()
            ' The details are reset on every run, and the payment-forms client save value is
            ' zeroed, so nothing chosen in an earlier run carries over.
            Me.Controlador_Dados.Detalhe_Cli_For.Inicializar()
            Me.Controlador_Dados.Detalhe_Conta_Bancaria.Inicializar()
            Me.Controlador_Dados.Detalhe_Plano_Contas3_Conta_Pagar.Inicializar()

            Me.Controlador_Dados.Formas_Recebimento_Pagamento.Detalhe_Cli_For.Valor_Salvar = 0

            ' An order of 0 means no default debit account is configured: the key falls back to
            ' the fixed 'Tarifas Diversas' code for the payables-expenses origin only, and to an
            ' empty key for any other origin. Otherwise the configured order becomes the save
            ' value.
            If Me.Controlador_Dados.Configuracoes_Manutencao_Desconto_Custodia.ORDEM_PLANO_CONTAS3_PADRAO_DEBITO = 0 Then
                Me.Controlador_Dados.Detalhe_Plano_Contas3_Conta_Pagar.Valor_Chave = If(Me.Controlador_Dados.Tela_Origem = S9_Ambiente.Enumerador.Financeiro.Tela_De_Origem.FINANCEIRO_Minha_Lista_Contas_Pagar_Despesas,
                                                                                        JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Financeiro.Plano_Contas3_Fixos.Tarifas_Diversas), "")
            Else
                Me.Controlador_Dados.Detalhe_Plano_Contas3_Conta_Pagar.Valor_Salvar = Me.Controlador_Dados.Configuracoes_Manutencao_Desconto_Custodia.ORDEM_PLANO_CONTAS3_PADRAO_DEBITO
            End If

            ' The simulator, just cleared by Limpar_Propriedades, receives the same selected
            ' accounts the totals were taken from.
            Me.Controlador_Dados.Simulador.Informar_Contas(Me.Controlador.Lista_Selecionados)

            Dim Tipo_Acao_Financeiro As S9_Ambiente.Enumerador.Financeiro.Tipos_De_Conta_Grupo

            ' IsChecked is a nullable Boolean, so both False and Nothing pick Oito; only an
            ' explicit True picks Dois.
            If Me.Filtro_Busca.Grupo_Parcelamentos.IsChecked = True Then
                Tipo_Acao_Financeiro = S9_Ambiente.Enumerador.Financeiro.Tipos_De_Conta_Grupo.Dois
            Else
                Tipo_Acao_Financeiro = S9_Ambiente.Enumerador.Financeiro.Tipos_De_Conta_Grupo.Oito
            End If

            Me.Controlador_Dados.Tipo_Acao = Tipo_Acao_Financeiro
            '-----------------------------------------------------------------------------------------------------------------------------------------------------------
            ' Calculos
            '-----------------------------------------------------------------------------------------------------------------------------------------------------------

            _Tela_Desconto = New CustodyDiscountControl(Me.Controlador_Dados,
                                                        "Cheque(s) Selecionado(s)",
                                                        "Valor",
                                                        "Taxa",
                                                        "Total",
                                                        False)
            ' A new discount control is built on each run from the just-filled Controlador_Dados,
            ' with fixed captions for the selection, value, fee and total; its Confirmou and
            ' Cancelou events reach the handlers below through the WithEvents field.
            S9_Funcoes.Modulo_Animacoes.Exibir_Tela(Me._Tela_Desconto, Me.Tela_Raiz, Me.Tela_Em_Si, True)
        Catch ex As Exception
            S9_Funcoes.Dialogo.Exibir(Me.Tela_Raiz,
                                      Me.Tela_Em_Si,
                                      "Atenção",
                                      ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The settings screen is bound to the same Configuracoes_Manutencao object that
    ''' Clicou_Executar_Acao reads the fee and maximum from.
    ''' </summary>
    Public Overrides Sub Clicou_Menu_Configurar()
        Dim Tela_Configuracao As New UC_Financeiro_Configuracao_Custodia_Cheques(Me.Controlador_Dados.Configuracoes_Manutencao)

        ' Logged before the screen is shown, under the financial maintenance screen with the basic
        ' 'opened' action.
        S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.Financeiro, S9_Classe_Dados.Util.Log.Enum.Telas.Financeiro_Manutencao, S9_Classe_Dados.Util.Log.Enum.Acao_BASICO.Abriu)

        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(Tela_Configuracao, Me.Tela_Raiz, Me.Tela_Em_Si, True)
    End Sub

    ''' <summary>
    ''' Async Sub called from _Tela_Desconto_Confirmou without awaiting, so that handler returns
    ''' while the custody call is pending. When the call returns False nothing else happens and the
    ''' open screens stay visible.
    ''' </summary>
    Private Async Sub Formas_Recebimento_Pagamento_Confirmou()
        Dim Confirmado As Boolean = False

        ' The live selection is passed in, and the Boolean result alone decides whether the lists
        ' and screens are updated.
        Confirmado = Await Controlador_Dados.Custodiar_Cheques_Selecionados(Controlador.Lista_Selecionados)

        If Confirmado Then
            ' The cheques of this batch are taken before My List is cleared, which empties Lista_Selecionados.
            Dim Cheques_Baixados As New ObservableCollection(Of S9_Classe_Dados.IFinanceiro_Contas)(Me.Controlador.Lista_Selecionados)
            ' Clearing My List empties Lista_Selecionados, so the removal below and the print
            ' prompt both work from the copy taken above.
            Me.Controlador.Minha_Lista.Clear()

            '-----------------------------------------------------------------------------------------------------------------------------------------------------------
            ' Remove as contas que estavam na minha lista da lista filtrada.
            '-----------------------------------------------------------------------------------------------------------------------------------------------------------
            JaltaRio_Funcoes.Observable.RemoveRange(Me.Controlador.Lista_Filtrada, Cheques_Baixados)
            '-----------------------------------------------------------------------------------------------------------------------------------------------------------
            ' Remove as contas que estavam na minha lista da lista filtrada.
            '-----------------------------------------------------------------------------------------------------------------------------------------------------------

            S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Me._Tela_Desconto)
            ' The discount control is hidden first; the print question is only asked from the
            ' completion callback of hiding the payment-forms screen, and it carries the copied
            ' accounts.
            S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Me._Formas_Recebimento, 300, 0, True, Sub()
                                                                                               Me.Verifica_Configuracao(Cheques_Baixados)
                                                                                           End Sub)

        End If
    End Sub

    ''' <summary>
    ''' Asks whether to print the cheque list, with 'Sim' as the default button. Lista_Relatorio is
    ''' held by the completion handler until the dialog closes, so callers pass a copy taken before
    ''' My List was cleared.
    ''' </summary>
    Private Sub Verifica_Configuracao(ByVal Lista_Relatorio As ObservableCollection(Of S9_Classe_Dados.IFinanceiro_Contas))
        Dim Dlg As S9_Funcoes.Dialogo = New S9_Funcoes.Dialogo(Tela_Raiz,
                                                               Tela_Em_Si,
                                                               "Atenção",
                                                               "Deseja imprimir a relação de cheques?",
                                                               {"Sim",
                                                                "Não"},
                                                               {"Estilo_Botao_Busca",
                                                                "Estilo_Botao_Apagar"},
                                                               False,
                                                               "Sim")

        ' Runs when the dialog completes: on 'Sim' the report for the given accounts is opened
        ' first, and for either answer the base's post-completion check follows.
        AddHandler Dlg.Dialogo_Concluido, Sub(Dlg_1, DC_e)
                                              If Dlg_1.Botao_Selecionado = "Sim" Then
                                                  Me.Abrir_Relatorio_Cheques_Custodiados(Lista_Relatorio)
                                              End If

                                              MyBase.Verifica_Configuracao_Apos_Concluir()
                                          End Sub
    End Sub

    Public Overrides Sub Clicou_Help_Tela()
        If Me._helpPopup Is Nothing OrElse Me._helpPopup.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then
            Me._helpPopup = New Ajuda_Tela_Financeiro_Minha_Lista_Custodia_Cheques()
            Me._helpPopup.Mostrar(Me,
                                  Me.B_Ajuda)
        End If
    End Sub

    '-----------------------------------------------------------------------------------------------------------------------------------------------------------
    ' Tela de Desconto de Cheques
    '-----------------------------------------------------------------------------------------------------------------------------------------------------------
    Private Sub _Tela_Desconto_Confirmou() Handles _Tela_Desconto.Confirmou
        ' Copies the client chosen through the discount control into the payment-forms details;
        ' Desabilita_Buscas is set before and cleared after the three assignments, so searches are
        ' off while Valor_Salvar, Valor_Chave and Valor_Detalhe are written.
        Me.Controlador_Dados.Formas_Recebimento_Pagamento.Detalhe_Cli_For.Desabilita_Buscas = True
        Me.Controlador_Dados.Formas_Recebimento_Pagamento.Detalhe_Cli_For.Valor_Salvar = Me.Controlador_Dados.Detalhe_Cli_For.Valor_Salvar
        Me.Controlador_Dados.Formas_Recebimento_Pagamento.Detalhe_Cli_For.Valor_Chave = Me.Controlador_Dados.Detalhe_Cli_For.Valor_Chave
        Me.Controlador_Dados.Formas_Recebimento_Pagamento.Detalhe_Cli_For.Valor_Detalhe = Me.Controlador_Dados.Detalhe_Cli_For.Valor_Detalhe
        Me.Controlador_Dados.Formas_Recebimento_Pagamento.Detalhe_Cli_For.Desabilita_Buscas = False

        ' The same guarded copy for the bank account.
        Me.Controlador_Dados.Formas_Recebimento_Pagamento.Detalhe_Conta_Bancaria.Desabilita_Buscas = True
        Me.Controlador_Dados.Formas_Recebimento_Pagamento.Detalhe_Conta_Bancaria.Valor_Salvar = Me.Controlador_Dados.Detalhe_Conta_Bancaria.Valor_Salvar
        Me.Controlador_Dados.Formas_Recebimento_Pagamento.Detalhe_Conta_Bancaria.Valor_Chave = Me.Controlador_Dados.Detalhe_Conta_Bancaria.Valor_Chave
        Me.Controlador_Dados.Formas_Recebimento_Pagamento.Detalhe_Conta_Bancaria.Valor_Detalhe = Me.Controlador_Dados.Detalhe_Conta_Bancaria.Valor_Detalhe
        Me.Controlador_Dados.Formas_Recebimento_Pagamento.Detalhe_Conta_Bancaria.Desabilita_Buscas = False

        ' Called after both copies, so the payment-forms details already hold the client and bank
        ' account when the custody call starts.
        Me.Formas_Recebimento_Pagamento_Confirmou()
    End Sub

    Private Sub _Tela_Desconto_Cancelou() Handles _Tela_Desconto.Cancelou
        ' Cancelling only hides the discount control and then puts focus on B_Receber; the
        ' controller values filled by Clicou_Executar_Acao are reset by the next run.
        S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Me._Tela_Desconto, , , , Sub() Me.B_Receber.Focus())
    End Sub
    '-----------------------------------------------------------------------------------------------------------------------------------------------------------
    ' Tela de Desconto de Cheques
    '-----------------------------------------------------------------------------------------------------------------------------------------------------------

    Protected Overrides Sub Alterar_Visibilidade_Colunas()
    End Sub
#End Region

#Region "Eventos"
    ''' <summary>
    ''' Adds two checks before delegating to the base add: something must be selected in the
    ''' filtered list, and the account type must agree with what My List already holds.
    ''' </summary>
    Protected Overrides Sub B_Adicionar_Click()
        '--------------------------------------------------------------------------------------------------------------------------------------------------------------
        ' Validação se o usuário selecionou algum registro no filtro
        '--------------------------------------------------------------------------------------------------------------------------------------------------------------
        If Me.Controlador.Lista_Filtrada_Selecionados.Count = 0 Then
            ' An empty filtered selection ends the click with a small dialog, and the base add is
            ' never called.
            S9_Funcoes.Dialogo.Exibir(Me.Tela_Raiz,
                                                    Me.Tela_Em_Si,
                                                    "Atenção",
                                                    "Selecione ao menos um registro para incluir na lista.",
                                                    , , , , S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno)
            Exit Sub
        End If
        '--------------------------------------------------------------------------------------------------------------------------------------------------------------
        ' Validação se o usuário selecionou algum registro no filtro
        '--------------------------------------------------------------------------------------------------------------------------------------------------------------

        '--------------------------------------------------------------------------------------------------------------------------------------------------------------
        ' Verificação se já existe algum tipo de conta diferente na Minha Lista
        '--------------------------------------------------------------------------------------------------------------------------------------------------------------
        If Me.Controlador.Minha_Lista.Count > 0 Then
            ' Only the first item of Minha_Lista and the first item of Lista_Filtrada_Selecionados are
            ' compared. The add is refused when exactly one of the two is a cheque, and two
            ' non-cheque types are let through.
            If (Me.Controlador.Minha_Lista.First.Tipo_Conta = JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Financeiro.Tipos_Conta.Cheque) And
                Me.Controlador.Lista_Filtrada_Selecionados.First.Tipo_Conta <> JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Financeiro.Tipos_Conta.Cheque)) OrElse
               (Me.Controlador.Minha_Lista.First.Tipo_Conta <> JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Financeiro.Tipos_Conta.Cheque) And
                Me.Controlador.Lista_Filtrada_Selecionados.First.Tipo_Conta = JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Financeiro.Tipos_Conta.Cheque)) Then
                ' E.g. My List starting with a cheque and a first selected filtered account of
                ' another type reaches this dialog, and the base add is skipped.
                S9_Funcoes.Dialogo.Exibir(Me.Tela_Raiz,
                                          Me.Tela_Em_Si,
                                          "Atenção",
                                          "Apenas um tipo de conta pode ser adicionado à 'Minha Lista'.",
                                          , , , , S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno)
                Exit Sub
            End If
        End If
        '--------------------------------------------------------------------------------------------------------------------------------------------------------------
        ' Verificação se já existe algum tipo de conta diferente na Minha Lista
        '--------------------------------------------------------------------------------------------------------------------------------------------------------------

        MyBase.B_Adicionar_Click()
    End Sub
#End Region

    ''' <summary>
    ''' Carries one custody run across its steps: RunCustody does the work and keeps any exception
    ''' in Error, FinishCustody branches on Error, and the other methods are the continuations it or
    ''' a confirmation dialog chains to. Owner must be set before any method runs, since each reads
    ''' through it.
    ''' </summary>
    Friend Class CustodyRunState
        ''' <summary>
        ''' Invoked by OnConfirmDialogClosed whichever button is pressed, so it must be set before
        ''' that handler runs.
        ''' </summary>
        Public Callback As UiCallback
        Public [Error] As Exception
        ''' <summary>
        ''' Filled by FinishCustody from the selection before My List is cleared, and passed on by
        ''' PromptReportConfiguration.
        ''' </summary>
        Public SelectedAccounts As ObservableCollection(Of S9_Classe_Dados.IFinanceiro_Contas)
        ''' <summary>
        ''' Hidden by FinishCustody in both branches.
        ''' </summary>
        Public Spinner As S9_Funcoes.Espera_Circular
        Public Owner As Tela_Financeiro_Minha_Lista_Custodia_Cheques

        ''' <summary>
        ''' Any exception thrown by the custody call is stored in Error instead of escaping, leaving
        ''' FinishCustody to report it.
        ''' </summary>
        Public Sub RunCustody()
            Try
                Me.Owner.Controlador_Dados.Custodiar_Cheques_Selecionados(Me.Owner.Controlador.Lista_Selecionados)
            Catch ex As Exception
                Me.[Error] = ex
            End Try
        End Sub

        ''' <summary>
        ''' On success: copy the selection, clear My List, remove from the filtered list, log each
        ''' cheque, hide the spinner, then hide the payment forms with the report prompt as
        ''' completion. On failure only the spinner is hidden, and the error is shown once it is
        ''' gone.
        ''' </summary>
        Public Sub FinishCustody()
            If Me.[Error] Is Nothing Then
                ' The copy is taken before Minha_Lista.Clear, which empties Lista_Selecionados, so
                ' the log loop and the report use the processed accounts.
                Me.SelectedAccounts = JaltaRio_Funcoes.Observable.ToObservableCollection(Of S9_Classe_Dados.IFinanceiro_Contas)(Me.Owner.Controlador.Lista_Selecionados)
                Me.Owner.Controlador.Minha_Lista.Clear()

                '-----------------------------------------------------------------------------------------------------------------------------------------------------------
                ' Remove as contas que estavam na minha lista da lista filtrada.
                '-----------------------------------------------------------------------------------------------------------------------------------------------------------
                JaltaRio_Funcoes.Observable.RemoveRange(Me.Owner.Controlador.Lista_Filtrada, Me.Owner.Controlador.Lista_Selecionados)
                '-----------------------------------------------------------------------------------------------------------------------------------------------------------
                ' Remove as contas que estavam na minha lista da lista filtrada.
                '-----------------------------------------------------------------------------------------------------------------------------------------------------------

                For Each Conta_Log As S9_Classe_Dados.IFinanceiro_Contas In Me.SelectedAccounts
                    ' One log entry per cheque under the custody screen with the intermediate
                    ' 'Baixa' action; the ###,###,##0.00 pattern gives two decimals and
                    ' culture-dependent group separators, e.g. 1234.5 becomes 1.234,50 under
                    ' pt-BR, and dates are written day/month/year.
                    S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.Financeiro,
                                                          S9_Classe_Dados.Util.Log.Enum.Telas.Financeiro_Custodia_Cheques,
                                                          S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Baixa,
                                                          "Custodiou cheque. " &
                                                          "Cliente: " & Conta_Log.Codigo_Cliente & ". " &
                                                          "Descrição: " & Conta_Log.Descricao & ". " &
                                                          "Valor: " & Format(Conta_Log.Valor_Total, "###,###,##0.00") & ". " &
                                                          "Emissão: " & Format(Conta_Log.Data_Emissao, "dd/MM/yyyy") & ". " &
                                                          "Vencimento: " & Format(Conta_Log.Data_Vencimento, "dd/MM/yyyy"))
                Next

                S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Me.Spinner)
                S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Me.Owner._Formas_Recebimento, 300, 0, True, AddressOf Me.PromptReportConfiguration)
            Else
                ' ShowError runs only from the completion of hiding the spinner.
                S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Me.Spinner, 300, 0, True, AddressOf Me.ShowError)
            End If
        End Sub

        Public Sub PromptReportConfiguration()
            ' A nested class may call the Owner's private Verifica_Configuracao because nested
            ' types share the containing class's access.
            Me.Owner.Verifica_Configuracao(Me.SelectedAccounts)
        End Sub

        ''' <summary>
        ''' Only reached from the failure branch of FinishCustody, where Error has been set.
        ''' </summary>
        Public Sub ShowError()
            S9_Funcoes.Dialogo.Exibir(Me.Owner.Tela_Raiz,
                                      Me.Owner.Tela_Em_Si,
                                      "Atenção",
                                      Me.[Error].Message)
        End Sub

        ''' <summary>
        ''' On 'Sim' the receipt screen is opened with Callback.Invoke and False passed along; any
        ''' other button invokes Callback at once.
        ''' </summary>
        Public Sub OnConfirmDialogClosed(ByVal Dlg As S9_Funcoes.Dialogo,
                                         ByVal DC_e As S9_Funcoes.Dialogo_Concluido_EventArgs)
            If Dlg.Botao_Selecionado = "Sim" Then
                Me.Owner.Abrir_Tela_Recibo(AddressOf Me.Callback.Invoke, False)
            Else
                Me.Callback.Invoke()
            End If
        End Sub

    End Class

    ''' <summary>
    ''' Links a search-completed event to opening a report; Report must be assigned before the event
    ''' fires, since OpenReport calls it directly.
    ''' </summary>
    Friend Class ReportOpener
        Public Report As S9_Classes.Classe_Parcelas_Cheques_Descontados_Relatorio

        Public Sub OnSearchCompleted(ByVal sender As Object,
                                     ByVal e As JaltaRio_Classe_Dados.Pesquisa_ConcluidaEventArgs)
            ' The event arguments are ignored: a UiCallback wrapping OpenReport is created and
            ' invoked immediately, so every completion opens the report.
            Call New UiCallback(AddressOf Me.OpenReport).Invoke()
        End Sub

        Public Sub OpenReport()
            Me.Report.Abrir_Relatorio()
        End Sub

    End Class

End Class
