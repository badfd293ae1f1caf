' Keyboard shortcuts, load-time setup, header buttons, fiscal document popups and boleto actions
' for the market sales movement screen. All actions are gated on `Controlador_Movimento`: its
' operation type, its current line and its permissions and settings. The fiscal document list
' raises button clicks that are routed, by the model of the clicked item's document, to one popup
' per model kind. Each popup instance is held in a Static local so that only one of each kind is
' open at a time. The two boleto actions and `Enviar_Boletos_Email` first pick their host grids
' and focus target. If the shortcut screen is on top, they use that screen's grids and its boleto
' button instead of the main screen.
Imports JaltaRioControls
Imports JaltaRioControls.Botoes.ToggleButtonGroups
Imports S9_Classe_Dados
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Classes.Retornos
Imports S9_Ambiente.Enumerador
Imports S9_Ambiente.Ambiente
Imports S9_Excecao
Imports S9_Recursos
Imports S9_Classes.Classe_Emails
Imports S9_Classes.Classe_Sincronizacao
Imports S9_Funcoes
Imports S9_Funcoes.Animacoes


Partial Public Class Tela_Movimento_Layout_Saida_Mercado
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

#Region "Membros"


#End Region


    ''' <summary>
    ''' Central shortcut dispatcher. The event is marked handled up front, and each branch that does
    ''' not use the key sets `Handled` back to False so the key reaches the focused control. Some
    ''' branches leave it True and so swallow the key even when nothing runs: Shift+F2, F7, F9
    ''' without permission or with `Fechar_Dia` disabled, and F11 when the permission dialog is
    ''' shown.
    ''' </summary>
    Private Sub Tela_Movimento_Layout_Saida_Mercado_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        e.Handled = True
        ' Modifiers are read from the primary keyboard device at the moment of the event, so one
        ' keystroke can satisfy several of these flags at once.
        Dim Alt As Boolean = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Alt) = ModifierKeys.Alt
        Dim Shift As Boolean = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Shift) = ModifierKeys.Shift
        Dim Control As Boolean = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control
        ' With Alt held, WPF reports `Key.System` and puts the real key in `SystemKey`. Without
        ' this, none of the Alt+letter cases below would match.
        Dim Tecla As Key = If(e.Key = Key.System, e.SystemKey, e.Key)

        ' While the screen content is disabled, for example under a modal overlay, every key
        ' passes through untouched.
        If Tela_Em_Si.IsEnabled = False Then
            e.Handled = False
            Exit Sub
        End If

        Select Case Tecla
            Case Key.F1
                ' `Or` does not short-circuit, so `Executing_Fiscal` is read even when the
                ' operation type is 0. With type 0 or a fiscal run active, F1 opens help for this
                ' screen; otherwise it opens the shortcut screen.
                If Controlador_Movimento.Tipo_Operacao = 0 Or Fiscal.Geral.Executando_Fiscal Then
                    S9_Utilitarios_Dados.Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)
                Else
                    Exibir_Tela_Atalho()
                End If
            Case Key.T
                If Alt Then
                    If B_Totais.IsEnabled Then B_Totais_MouseUp()
                Else
                    e.Handled = False
                End If
            Case Key.A
                If Alt Then
                    If B_Despesas_Acessorias.IsEnabled Then Chamar_Tela_Despesas_Acessorias()
                Else
                    e.Handled = False
                End If
            Case Key.N

                If Alt Then
                    If Informacao_NFSe.IsEnabled = False Then Exit Sub
                Else
                    e.Handled = False
                End If
            Case Key.D
                If Alt Then
                    If B_Desconto.IsEnabled Then Chamar_Tela_Descontos()
                Else
                    e.Handled = False
                End If
            Case Key.V
                If Alt Then
                    If Obs_Fiscais.IsEnabled Then Obs_Ficais_MouseUp()
                Else
                    e.Handled = False
                End If
            Case Key.O
                If Alt Then
                    If Button_Troca_Operacao.IsEnabled Then Button_Troca_Operacao_Click()
                Else
                    e.Handled = False
                End If
            Case Key.C
                ' The permission object is cast to the sales permission class, so this branch
                ' assumes the controller holds that concrete type. Each Alt+C toggles
                ' `Exibir_Custo`.
                If Alt AndAlso CType(Controlador_Movimento.Permissoes_Movimento, S9_Classes.Classe_Movimento_Saidas_Permissoes_Func).VENDAS_VER_CUSTO_EM_TOTAIS Then
                    Me.Exibir_Custo = Not Me.Exibir_Custo
                Else
                    e.Handled = False
                End If
            Case Key.F2
                ' Shift+F2 exits while `Handled` is still True, so the key is consumed and nothing
                ' is saved.
                If Shift Then
                    Exit Sub
                Else
                    ' This check repeats the one at the top of the method. The save button gets
                    ' focus before the save runs, which moves focus off any editor still being
                    ' typed in.
                    If Tela_Em_Si.IsEnabled Then
                        B_Gravar.Focus()
                        B_Gravar_MouseUp()
                    Else
                        e.Handled = False
                    End If
                End If
            Case Key.F3
                ' Shift+F3 opens receiving directly, skipping the enabled and visible checks that
                ' plain F3 applies to `B_Receber`.
                If Shift Then
                    Chamar_Tela_Recebimento(False, True)
                Else
                    If Alt = False Then
                        If B_Receber.IsEnabled AndAlso B_Receber.IsVisible Then
                            B_Receber.Focus()
                            B_Receber_MouseUp()
                        End If
                    Else
                        e.Handled = False
                    End If
                End If
            Case Key.F4
                If Shift Then
                    Chamar_UC_Troca_Simplificada()
                Else
                    If Alt = False Then
                        If B_Estoque.IsEnabled AndAlso B_Estoque.IsVisible Then
                            B_Estoque.Focus()
                            B_Estoque_MouseUp()
                        End If
                    Else
                        e.Handled = False
                    End If
                End If
            Case Key.F5
                If Shift Then
                    Chamar_UC_Endereco_Entrega()
                Else
                    If B_Limpar.IsEnabled Then
                        B_Limpar_MouseUp()
                    Else
                        e.Handled = False
                    End If
                End If
            Case Key.F6
                ' Shift+F6 asks the main window, found by reflection, to close all windows. The
                ' boolean it returns (whether the close was cancelled) is stored as
                ' `Exibindo_Troca_Usuario` on the parent menu. `Item_Anterior` is handed over
                ' first so the menu can return to this screen. The argument list must match the
                ' main window's method signature, or `Invoke` throws at runtime.
                If Shift Then 'Atalho para troca de usuário 
                    If Seguranca.Habilita_Corporate AndAlso Controlador_Movimento.Configuracoes_Movimento.HABILITA_TROCAR_USUARIO Then
                        Menu_Pai.Item_Anterior = Item_Anterior
                        Dim Metodo As System.Reflection.MethodInfo = System.Windows.Application.Current.MainWindow.GetType.GetMethod("Fechar_Todas_Janelas")
                        Dim _Cancelado As Boolean = Metodo.Invoke(System.Windows.Application.Current.MainWindow, {True, True, True, Me.Tipo_Tela})
                        Menu_Pai.Exibindo_Troca_Usuario = _Cancelado
                    Else
                        e.Handled = False
                    End If
                Else
                    ' Focus moves first to the display block and then to the sequence text box.
                    ' Both calls are conditioned on the display block being enabled, not the text
                    ' box.
                    If TextBlockExibicao_Sequencia.IsEnabled Then
                        TextBlockExibicao_Sequencia.Focus()
                        TextBox_Sequencia.Focus()
                    End If
                End If
            Case Key.F7
                Atalhos_Troca_MouseUp()
            ' F9 needs the shortcut permission and then an enabled `Fechar_Dia` item. Failing
            ' either, the key is still consumed.
            Case Key.F9 '//Fechar Dia
                If Controlador_Movimento.Permissoes_Movimento.PODE_FECHAR_CAIXA_ATALHO Then
                    If Fechar_Dia.IsEnabled Then B_Fechar_Dia_MouseUp()
                End If
            Case Key.F10 '//Atalhos
                ' F10 reacts only for operation type 1. For other types the key is consumed and
                ' nothing happens.
                If Controlador_Movimento.Tipo_Operacao = 1 Then Exibir_Tela_Atalho()
            Case Key.F11
                If B_Buscar.IsEnabled Then
                    ' The search permission is checked only after the button is found enabled. On
                    ' denial a dialog is shown and focus stays where it was.
                    If Permite_Busca() = False Then
                        S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Seu usuário não tem permissão para fazer a busca.", , , )
                        Exit Sub
                    End If
                    B_Buscar.Focus()
                    B_Buscar_MouseUp()
                End If
            Case Key.F12
                If Alt = False Then
                    ' F12 calls the receiving screen with a third flag set, unlike F3, and only
                    ' while the receive button is enabled and visible.
                    If B_Receber.IsEnabled AndAlso B_Receber.IsVisible Then Chamar_Tela_Recebimento(True, True, True)
                Else
                    e.Handled = False
                End If
            Case Else
                e.Handled = False
        End Select
    End Sub


#Region "Inicio"
    ''' <summary>
    ''' `Loaded` fires again each time the screen is re-attached to the visual tree. The Static
    ''' flag, kept per instance in an instance method, makes the one-time setup run once. Adding
    ''' `Menu_Fiscal` to a second parent, or adding the click handler twice, would throw or
    ''' duplicate popups.
    ''' </summary>
    Private Sub Tela_Movimento_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Static PopupsCarregados As Boolean
        If Not PopupsCarregados Then
            PopupsCarregados = True

            Grid_Host_Menu_Fiscal.Children.Add(Menu_Fiscal)

            ' A single routed handler on the list box catches the `Click` of any button inside its
            ' items, so no handler is needed per item template.
            Listbox_Documentos_Fiscais.AddHandler(Button.ClickEvent, New RoutedEventHandler(AddressOf Listbox_Documentos_Fiscais_Selecionou_Modelo))
        End If

        ' These two steps run on every load, not just the first, so the start screen check and the
        ' contingency notice are repeated whenever the screen is shown again.
        Verificar_Necessidade_Tela_Inicio()
        Tela_Aviso_Contingencia_Movimento.Exibir(Tela_Raiz, Tela_Em_Si)
    End Sub
#End Region

#Region "Limpar"

    Public Sub Limpar() Implements ITela_Movimento.Limpar
        Me.B_Limpar_MouseUp()
    End Sub
    ''' <summary>
    ''' Focusing the clear button first commits any pending edit through focus loss before `Novo`
    ''' resets the movement.
    ''' </summary>
    Public Sub B_Limpar_MouseUp()
        B_Limpar.Focus()
        Novo()
    End Sub
#End Region

    Private Sub B_Trocar_Vendedor1_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles B_Trocar_Vendedor1.Click
        Me.Trocar_Vendedor1()
    End Sub

#Region "Botões do cabeçalho"

    Protected Sub Atalhos_Troca_MouseUp() Handles Atalhos_Troca.MouseUp
        Me.Abrir_Tela_Atalhos_Troca()
    End Sub


    Private Sub B_Maximizar_Tela_Click(sender As Object, e As RoutedEventArgs) Handles B_Maximizar_Tela.Click
        Cabecalho.Maximizar_Restaurar()
    End Sub
    Private Sub B_Minimizar_Tela_Click(sender As Object, e As RoutedEventArgs) Handles B_Minimizar_Tela.Click
        Cabecalho.Minimizar()
    End Sub
    Private Sub B_Fechar_Tela_Click(sender As Object, e As RoutedEventArgs) Handles B_Fechar_Tela.Click
        Cabecalho.Fechar()
    End Sub
#End Region


    Public Sub Descer_Lista_Itens()
        ' The scroll is queued at `Render` priority, so it runs after pending `Normal` and
        ' `DataBind` dispatcher work. This gives a just-added item time to get a container before
        ' scrolling to the last one.
        Me.Dispatcher.BeginInvoke(New Action(AddressOf ScrollListToLastItem), System.Windows.Threading.DispatcherPriority.Render)
    End Sub

#Region "Documentos Fiscais"

    ''' <summary>
    ''' `OriginalSource` is the innermost element clicked inside the item's button. The code walks
    ''' up the visual tree to the enclosing `ListBoxItem` and uses its `DataContext` as the
    ''' document. Clicks outside any item, or from non-`FrameworkElement` sources, are ignored.
    ''' </summary>
    Private Sub Listbox_Documentos_Fiscais_Selecionou_Modelo(sender As Object, e As RoutedEventArgs)
        If TypeOf e.OriginalSource Is FrameworkElement = False Then Exit Sub
        Dim ListBoxItem As ListBoxItem = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of ListBoxItem)(CType(e.OriginalSource, FrameworkElement))
        If IsNothing(ListBoxItem) = False Then
            Dim Documento_Selecionado As Movimento_Documentos_Fiscais = ListBoxItem.DataContext
            ' Dispatch is by exact `Modelo` string. Codes "55", "65", "2D" and "02" each have
            ' their own popup, and anything else, including Nothing, falls to the generic popup.
            Select Case Documento_Selecionado.Modelo
                Case "55" : Abre_Popoup_NFe(Documento_Selecionado)
                Case "65" : Abre_Popoup_NFce(Documento_Selecionado)
                Case "2D" : Abre_Popoup_CF(Documento_Selecionado)
                Case "02" : Abre_Popoup_M2(Documento_Selecionado)
                Case Else : Abre_Popup_Outros(Documento_Selecionado)
            End Select
        End If
    End Sub

    Private Sub Abre_Popoup_NFe(ByVal Documento_Fiscal As S9_Classe_Dados.Movimento_Documentos_Fiscais)
        ' The popup field is Static, so it is kept per screen instance. A new popup is created
        ' only when none exists or the previous one is hidden. A click while one is visible is
        ' ignored, even if a different document was clicked. The other four popup methods follow
        ' this same rule.
        Static PopupNFe As UC_Movimento_Popup_NFe
        If PopupNFe Is Nothing OrElse PopupNFe.Situacao = JaltaRioPopup_Situacao.Oculta Then
            PopupNFe = New UC_Movimento_Popup_NFe(Documento_Fiscal)
            PopupNFe.Mostrar(Me, Listbox_Documentos_Fiscais)
        End If
    End Sub
    Private Sub Abre_Popoup_NFce(ByVal Documento_Fiscal As S9_Classe_Dados.Movimento_Documentos_Fiscais)
        Static PopupNFCe As UC_Movimento_Popup_NFCe
        If PopupNFCe Is Nothing OrElse PopupNFCe.Situacao = JaltaRioPopup_Situacao.Oculta Then
            PopupNFCe = New UC_Movimento_Popup_NFCe(Documento_Fiscal)
            PopupNFCe.Mostrar(Me, Listbox_Documentos_Fiscais)
        End If
    End Sub
    Private Sub Abre_Popoup_CF(ByVal Documento_Fiscal As S9_Classe_Dados.Movimento_Documentos_Fiscais)
        Static PopupCf As UC_Movimento_Popup_CF
        If PopupCf Is Nothing OrElse PopupCf.Situacao = JaltaRioPopup_Situacao.Oculta Then
            PopupCf = New UC_Movimento_Popup_CF(Documento_Fiscal)
            PopupCf.Mostrar(Me, Listbox_Documentos_Fiscais)
        End If
    End Sub
    Private Sub Abre_Popoup_M2(ByVal Documento_Fiscal As S9_Classe_Dados.Movimento_Documentos_Fiscais)
        Static PopupNm2 As UC_Movimento_Popup_NM2
        If PopupNm2 Is Nothing OrElse PopupNm2.Situacao = JaltaRioPopup_Situacao.Oculta Then
            PopupNm2 = New UC_Movimento_Popup_NM2(Documento_Fiscal)
            PopupNm2.Mostrar(Me, Listbox_Documentos_Fiscais)
        End If
    End Sub
    Private Sub Abre_Popup_Outros(ByVal Documento_Fiscal As S9_Classe_Dados.Movimento_Documentos_Fiscais)
        Static PopupOutros As UC_Movimento_Popup_Outros
        If PopupOutros Is Nothing OrElse PopupOutros.Situacao = JaltaRioPopup_Situacao.Oculta Then
            PopupOutros = New UC_Movimento_Popup_Outros(Documento_Fiscal)
            PopupOutros.Mostrar(Me, Listbox_Documentos_Fiscais)
        End If
    End Sub
#End Region

#Region "Metodos Sobrescrever"

    ''' <summary>
    ''' Hook for derived screens; this screen has no fiscal sale conversion step.
    ''' </summary>
    Protected Overridable Sub Transforma_Movimento_Em_Venda_Fiscal()
        'Nada acontece nesta tela!
    End Sub

    ''' <summary>
    ''' Default True means no open receipt blocks the caller. A derived fiscal screen can return
    ''' False to stop the flow.
    ''' </summary>
    Protected Overridable Function Cancela_Cupom_Fiscal_Se_Aberto() As Boolean
        Return True
    End Function

    Protected Overridable Sub Verifica_Conexao_Base_Dados()
        'Nada acontece nesta tela!
    End Sub
#End Region

#Region "Interface Menus"
    '//Implementação do Menu Fiscal 
    Public ReadOnly Property Menu_Principal As JaltaRioControls.JaltaRioMenu_Principal Implements ITela_Pai_Menu_Fiscal.Menu_Principal
        Get
            Return Me.Menu_Pai
        End Get
    End Property
    Private ReadOnly Property Tela_Em_Si1 As Grid Implements ITela_Pai_Menu_Fiscal.Tela_Em_Si
        Get
            Return Me.Tela_Em_Si
        End Get
    End Property
    Private ReadOnly Property Tela_Raiz1 As Grid Implements ITela_Pai_Menu_Fiscal.Tela_Raiz
        Get
            Return Me.Tela_Raiz
        End Get
    End Property

    ''' <summary>
    ''' The Static initializer runs once per instance on first access, so `Loaded` and the fiscal
    ''' menu interface share the same content object. It is made non-focusable so opening it does
    ''' not take focus from the movement fields.
    ''' </summary>
    Public ReadOnly Property Menu_Fiscal As Menu_Fiscal_Conteudo Implements ITela_Pai_Menu_Fiscal.Menu_Fiscal
        Get
            Static PopupMenuFiscal As Menu_Fiscal_Conteudo = New Menu_Fiscal_Conteudo(Me) With {.Focusable = False}
            Return PopupMenuFiscal
        End Get
    End Property
#End Region

#Region " Click do Tela_Config "
    Private Sub B_Config_Tela_Click(sender As Object, e As RoutedEventArgs) Handles B_Config_Tela.Click
        Chama_Tela_Configuracoes(Tela_Raiz, Tela_Em_Si)
    End Sub
#End Region

    Private Sub B_Estoque_MouseUp()
        ' While an inventory check is already running, clicks are ignored, so a second check does
        ' not start on top of the first.
        If _Iniciado_Estoque Then Exit Sub 'Faz com que o clique no botão seja independente da inicialização da consulta de estoque
        Balao_Estoque.Iniciar()
    End Sub

    Private Sub B_Receber_MouseUp()
        Chamar_Tela_Recebimento(True, True)
    End Sub

#Region " Balao_Estoque "
    Private Sub Balao_Estoque_Verifica_Sucesso(sender As Object, e As JaltaRioBalaoAviso_Verifica_SucessoEventArgs) Handles Balao_Estoque.Verifica_Sucesso
        ' Animations are cancelled before the inventory is committed, so the balloon does not play
        ' its success sequence over whatever `Efetiva_Estoque` shows.
        e.Cancelar_Animacoes = True
        Efetiva_Estoque()
    End Sub
#End Region

    Private Sub Item_Fechar_Dia_MouseUp() Handles Item_Fechar_Dia.MouseUp

    End Sub

#Region "Boleto"

    ''' <summary>
    ''' Emails the movement's receivable boletos. Steps run in order: a movement must be loaded, its
    ''' financials must be committed, and Corporate access must be enabled. After that its accounts
    ''' are loaded and filtered to receivables. Each failing step shows a dialog and stops.
    ''' </summary>
    Public Sub B_Boleto_Email_MouseUp()

        Dim Tela_Pai As Grid = Tela_Raiz
        Dim Tela_Custom As Grid = Tela_Em_Si
        Dim Controle_Foco As Control = _UC_Movimento_Prod_Serv_Cabecalho.Busca_ProdServ

        ' When the shortcut screen is open on top of this screen, dialogs, the wait indicator and
        ' focus return go to that screen instead of the hidden main content.
        If Not Tela_Atalho Is Nothing AndAlso Tela_Raiz.Children.Contains(Tela_Atalho) Then
            Tela_Pai = Tela_Atalho.Tela_Raiz
            Tela_Custom = Tela_Atalho.Tela_Em_Si
            Controle_Foco = Tela_Atalho.B_Boleto
        End If

        ' Here a new, unsaved line is detected by `Linha_Nova`. The laser print method below
        ' checks `Ordem = 0` instead.
        If Controlador_Movimento.Linha_Nova Then
            Exibir_Dialogo("Atenção", "Encontre ou grave uma " & Controlador_Movimento.Entrada_Saida_Minusculo & ".", Controle_Foco)
            Exit Sub
        ElseIf Not Controlador_Movimento.Linha.Efetivado_Financeiro Then
            Exibir_Dialogo("Atenção", "Você deve primeiro efetivar o financeiro.", Controle_Foco)
            Exit Sub
        ElseIf Seguranca.Habilita_Corporate = False Then 'Caso não tenha acesso a opção
            ' The Corporate message returns focus to the current tab's control, not to
            ' `Controle_Foco`, even when the shortcut screen is on top.
            Exibir_Dialogo("Atenção", Sistema.Mensagem_Padrao_Para_Corporate, Retorna_Objeto_Foco_Aba_Atual())
        Else
            Dim _Classe_Financeiro As S9_Classes.Classe_Financeiro_Contas_v2 = New S9_Classes.Classe_Financeiro_Contas_v2(Financeiro.Pagar_Receber.Pagar, Financeiro.Tela_De_Origem.Movimentos)
            ' Accounts are looked up by the movement's `Ordem_Financeiro`, the parent key of its
            ' financial entries.
            _Classe_Financeiro.Pesquisar_Por_Ordem_Pai(Controlador_Movimento.Linha.Ordem_Financeiro, True)
            If _Classe_Financeiro.Lista.Count = 0 Then
                Exibir_Dialogo("Atenção", "Não existe nenhuma conta nesta " & Controlador_Movimento.Entrada_Saida_Minusculo & ".", Controle_Foco)
            Else
                Dim Tipo_Conta As String = JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Financeiro.Tipos_Conta.Receber)
                ' Only accounts whose type code equals the Receber enum code are kept, and their
                ' `Ordem` values become the boleto keys. For example, three accounts with one of
                ' type Receber give a one-element list.
                Dim Ordens As List(Of Integer) = (From c As IFinanceiro_Contas In _Classe_Financeiro.Lista Where c.Codigo_Tipo_Conta = Tipo_Conta Select c.Ordem).ToList
                If Ordens.Count = 0 Then
                    Exibir_Dialogo("Atenção", "Não existe nenhum boleto nesta " & Controlador_Movimento.Entrada_Saida_Minusculo & ".", Controle_Foco)
                Else
                    ' The wait indicator is shown before boleto generation starts. `Abrir_Boletos`
                    ' then reports progress, errors and completion through the three callbacks
                    ' passed to it.
                    Dim Espera As Espera_Circular = New Espera_Circular

                    Espera.Mensagem.Text = ""
                    Espera.Mensagem_Auxilixar.Text = "Iniciando ..."
                    Espera.Mensagem_Auxilixar.Visibility = Visibility.Visible

                    Exibir_Tela(Espera, Tela_Pai, Tela_Custom, True, 50)


                    Abrir_Boletos(Ordens, AddressOf Exibir_Email_Tela_Movimento_Boleto, AddressOf Erro_Exibido_Controlador_Gera_Boleto _
                                , AddressOf Progresso_Controlador_Gera_Boleto, "")
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds the email screen from a generator whose boleto list is already filled. Host grids and
    ''' focus target are chosen the same way as in `B_Boleto_Email_MouseUp`.
    ''' </summary>
    Private Sub Enviar_Boletos_Email(ByVal Controlador As S9_Classes.Classe_Gera_Boletos)
        Dim Tela_Pai As Grid = Tela_Raiz
        Dim Tela_Custom As Grid = Tela_Em_Si
        Dim Controle_Foco As Control = _UC_Movimento_Prod_Serv_Cabecalho.Busca_ProdServ

        If Not Tela_Atalho Is Nothing AndAlso Tela_Raiz.Children.Contains(Tela_Atalho) Then
            Tela_Pai = Tela_Atalho.Tela_Raiz
            Tela_Custom = Tela_Atalho.Tela_Em_Si
            Controle_Foco = Tela_Atalho.B_Boleto
        End If


        ' Only `Ordem`, `Codigo` and `Nome` of the current customer are copied into a fresh
        ' `Cli_For` for the email class; no other field is set.
        Dim _Cli_For_Email As Cli_For = New Cli_For With {.Ordem = Controlador_Movimento.Controlador_Cli_For.Linha.Ordem _
            , .Codigo = Controlador_Movimento.Controlador_Cli_For.Linha.Codigo _
            , .Nome = Controlador_Movimento.Controlador_Cli_For.Linha.Nome}


        Dim Classe_Envio_Email_Boleto As New S9_Classes.Classe_Envio_Email_Boleto(_Cli_For_Email, Controlador.Boletos.Lista_Boletos)
        Dim UC_EnviarEmail As New UC_Enviar_Email(Of S9_Classes.Classe_Envio_Email_Boleto)(Tela_Pai, Tela_Custom, Classe_Envio_Email_Boleto, "", S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Em_T, Controle_Foco)

        Exibir_Tela(UC_EnviarEmail, Tela_Pai, Tela_Custom, True, 300)
    End Sub

#End Region

#Region "Boleto Laser"

    Public Sub Boleto_Laser() Implements ITela_Movimento.Boleto_Laser
        Me.Imprimir_Boleto_Laser_MouseUp()
    End Sub

    ''' <summary>
    ''' Same validation chain as the email action, but a movement counts as missing when its `Ordem`
    ''' is 0. Once receivable accounts exist it opens the complementary text screen, which does the
    ''' laser printing.
    ''' </summary>
    Public Sub Imprimir_Boleto_Laser_MouseUp()
        Dim Tela_Pai As Grid = Tela_Raiz
        Dim Tela_Custom As Grid = Tela_Em_Si
        Dim Controle_Foco As Control = _UC_Movimento_Prod_Serv_Cabecalho.Busca_ProdServ

        If Not Tela_Atalho Is Nothing AndAlso Tela_Raiz.Children.Contains(Tela_Atalho) Then
            Tela_Pai = Tela_Atalho.Tela_Raiz
            Tela_Custom = Tela_Atalho.Tela_Em_Si
            Controle_Foco = Tela_Atalho.B_Boleto
        End If


        If Controlador_Movimento.Linha.Ordem = 0 Then
            Exibir_Dialogo("Atenção", "Encontre ou grave uma " & Controlador_Movimento.Entrada_Saida_Minusculo & ".", Controle_Foco)
            Exit Sub
        ElseIf Not Controlador_Movimento.Linha.Efetivado_Financeiro Then
            Exibir_Dialogo("Atenção", "Você deve primeiro efetivar o financeiro.", Controle_Foco)
            Exit Sub
        ElseIf Seguranca.Habilita_Corporate = False Then 'Caso não tenha acesso a opção
            Exibir_Dialogo("Atenção", Sistema.Mensagem_Padrao_Para_Corporate, Retorna_Objeto_Foco_Aba_Atual())
        Else
            Dim _Classe_Financeiro As S9_Classes.Classe_Financeiro_Contas_v2 = New S9_Classes.Classe_Financeiro_Contas_v2(Financeiro.Pagar_Receber.Pagar, Financeiro.Tela_De_Origem.Movimentos)
            _Classe_Financeiro.Pesquisar_Por_Ordem_Pai(Controlador_Movimento.Linha.Ordem_Financeiro, True)

            If _Classe_Financeiro.Lista.Count = 0 Then
                Exibir_Dialogo("Atenção", "Não existe nenhuma conta nesta " & Controlador_Movimento.Entrada_Saida_Minusculo & ".", Controle_Foco)
            Else
                Dim Tipo_Conta As String = JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Financeiro.Tipos_Conta.Receber)
                ' The `Ordens` list is built here only to check that at least one receivable
                ' account exists; it is not passed to the complementary text screen.
                Dim Ordens As List(Of Integer) = (From c As IFinanceiro_Contas In _Classe_Financeiro.Lista Where c.Codigo_Tipo_Conta = Tipo_Conta Select c.Ordem).ToList
                If Ordens.Count = 0 Then
                    Exibir_Dialogo("Atenção", "Não existe nenhum boleto nesta " & Controlador_Movimento.Entrada_Saida_Minusculo & ".", Controle_Foco)
                Else
                    Dim UC_Movimento_Boleto_Laser As UC_Movimento_Boleto_Texto_Complementar = New UC_Movimento_Boleto_Texto_Complementar(Me)
                    UC_Movimento_Boleto_Laser.Retorno_Foco = Controle_Foco

                    ' The handler is attached to a new control each time, so earlier screens do
                    ' not gather duplicate subscriptions. `carregar_Ordens` runs after that screen
                    ' reports a print.
                    AddHandler UC_Movimento_Boleto_Laser.Imprimiu, AddressOf carregar_Ordens

                    Exibir_Tela(UC_Movimento_Boleto_Laser, Tela_Pai, Tela_Custom, True, 300)
                End If
            End If
        End If
    End Sub

#End Region

End Class
