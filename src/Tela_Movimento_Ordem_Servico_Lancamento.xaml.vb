' Runs a dockable WPF screen where a service order is created, found, edited, copied, saved and
' printed, using general, problems and services tabs whose user controls are taken from
' Slider_Menu. Classe_Saida_Tela_Ordem_Servico_Lancamento is the DataContext and does the data
' work: the screen asks it for new lines, lookups, validation and writes, and reacts to its
' Gravacao_Concluida. A DirtyChecker over Grid_Conteudo tracks unsaved edits. It is paused before
' a line is replaced and started again afterwards, and its state enables both save buttons and
' decides whether the user may leave the current order. A new order is walked tab by tab through
' B_Gravar, while B_Gravar_2 writes in two passes around a spinner. Lookups run on worker tasks
' and finish on the dispatcher.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.ComponentModel
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes
Imports JaltaRio_Classe_Dados
Imports S9_DirtyChecker
Imports S9_Excecao
Imports JaltaRioControls
Imports S9_Utilitarios_Dados

''' <summary>
''' Screen for entering service orders, hosted as a dockable screen. It holds the controller, the
''' three tab controls and the overlays it opens, and it coordinates them through WithEvents fields
''' whose Handles methods attach whenever a field is assigned.
''' </summary>
Public Class Tela_Movimento_Ordem_Servico_Lancamento
    Inherits JaltaRioTela_Acoplavel

#Region "Atributos"

    ''' <summary>
    ''' Identifies the screen to the help files and to Grava_Log. The constructor switches it to the
    ''' services value when the screen is opened for the Serviços order type.
    ''' </summary>
    Private _Tela_Enum As S9_Ambiente.Enumerador.Tela_Origem_Logs = S9_Ambiente.Enumerador.Tela_Origem_Logs.Enum_Movimentos_Ordens_De_Servicos

    ''' <summary>
    ''' True while Editar is loading an order. Busca_Lateral_Preparando_Para_Mover refuses to move
    ''' the side list while it is set, so two loads cannot overlap.
    ''' </summary>
    Private _Editando As Boolean = False

    ''' <summary>
    ''' Timer that hides Balao_Desacoplar after five seconds. It is WithEvents, so assigning a new
    ''' Timer attaches _Timer_Elapsed and setting the field to Nothing detaches it.
    ''' </summary>
    Private WithEvents _Timer As System.Timers.Timer = Nothing

    ''' <summary>
    ''' Set by B_Copiar_OS_MouseUp before the order search opens. It makes the next Selecionou_Item
    ''' copy the chosen order instead of loading it, and is reset after the copy.
    ''' </summary>
    Private _Copiar_OS As Boolean

    ''' <summary>
    ''' Overlay that asks for an order number. Its Concluido event loads that number and its Fechar
    ''' event only closes the overlay.
    ''' </summary>
    Private WithEvents _Tela_Pesquisa_OS As Tela_Movimento_Ordem_Servico_Retorna_Sequencia

    ''' <summary>
    ''' Spinner shown while an order is being written. A non-Nothing value also marks the second
    ''' pass of B_Gravar_2_Valida_Gravacao, and _Controlador_Gravacao_Concluida resets it to
    ''' Nothing.
    ''' </summary>
    Private _Espera_Gravar_OS As Espera_Circular

    ''' <summary>
    ''' Spinner shared by Editar, Copiar_OS and the two spinner helpers. Each of them replaces it
    ''' with a new instance before showing it.
    ''' </summary>
    Private _Espera_Pesquisa As Espera_Circular

    ''' <summary>
    ''' Watches the controls under Grid_Conteudo for edits. Its IsDirty state drives DirtyChanged,
    ''' and Confirma_Cancelar_Alteracoes decides whether unsaved edits may be dropped.
    ''' </summary>
    Private WithEvents _DChecker As DirtyChecker

    ''' <summary>
    ''' Result of the last permission check for the configuration screen. It is recomputed on every
    ''' click of MENU_CONFIGURAR_TELA.
    ''' </summary>
    Private _Permite_Abrir_Configuracao As Boolean = False

    ''' <summary>
    ''' Screen controller and DataContext. It is WithEvents, so setting it through the Controlador
    ''' property also rewires the Gravacao_Concluida handler.
    ''' </summary>
    Private WithEvents _Controlador As Classe_Saida_Tela_Ordem_Servico_Lancamento

    ''' <summary>
    ''' Report controller for the order statement. A new one is created per print, and its
    ''' Pesquisa_Concluida event continues the print.
    ''' </summary>
    Private WithEvents _Controlador_Extrato_OS As Classe_OS_Extrato_Relatorio

#End Region

#Region "Propriedades"

    Public ReadOnly Property Tela_Enum As S9_Ambiente.Enumerador.Tela_Origem_Logs
        Get
            Return _Tela_Enum
        End Get
    End Property

    Public ReadOnly Property Editando As Boolean
        Get
            Return _Editando
        End Get
    End Property

    Public ReadOnly Property DChecker As DirtyChecker
        Get
            Return _DChecker
        End Get
    End Property

    ''' <summary>
    ''' Settable so other code can replace the controller. The new instance is not assigned to
    ''' DataContext here; only the constructor does that.
    ''' </summary>
    Public Property Controlador As Classe_Saida_Tela_Ordem_Servico_Lancamento
        Get
            Return _Controlador
        End Get
        Set(value As Classe_Saida_Tela_Ordem_Servico_Lancamento)
            _Controlador = value
        End Set
    End Property

    ''' <summary>
    ''' Tab controls are exposed so their own code and other screens can reach fields such as
    ''' Cliente_Busca through this screen.
    ''' </summary>
    Public ReadOnly Property UC_Geral As ServiceOrderEntryControl
        Get
            Return _UC_Geral
        End Get
    End Property

    Public ReadOnly Property UC_Problema As UC_Movimento_Ordem_Servico_Lancamento_Problemas
        Get
            Return _UC_Problema
        End Get
    End Property

    Public ReadOnly Property UC_Servicos As UC_Movimento_Ordem_Servico_Lancamento_Servicos
        Get
            Return _UC_Servicos
        End Get
    End Property


    ''' <summary>
    ''' Order search overlay, shared by the Find and Copy buttons. Remove_Tela_Busca_Ordem_Servico
    ''' and the Fechou_Tela handler set it to Nothing, which detaches its handlers.
    ''' </summary>
    Private WithEvents _Tela_Busca_Ordem_Servico As Tela_Movimento_Ordem_Servico_Buscas
    ''' <summary>
    ''' Configuration overlay created by MENU_CONFIGURAR_TELA and released by
    ''' Remove_Tela_Configuracoes_Ordem_Servico.
    ''' </summary>
    Private WithEvents _Tela_Configuracao_Ordem_Servico As Tela_Movimento_Ordem_Servico_Lancamento_Configuracoes

#End Region

#Region "Inicialização"

    Private _UC_Geral As ServiceOrderEntryControl

    Private _UC_Problema As UC_Movimento_Ordem_Servico_Lancamento_Problemas

    Private _UC_Servicos As UC_Movimento_Ordem_Servico_Lancamento_Servicos

    ''' <summary>
    ''' Builds the controller for the requested order type and gives it an empty line before any tab
    ''' is wired, so the tab controls and bindings start with a line to show.
    ''' </summary>
    Public Sub New(ByVal Tipo_OS As Classe_Saida_Tela_Ordem_Servico_Lancamento.Enumerador_Tela_Ordem_Servico_Lancamento)
        InitializeComponent()

        ' Only the Serviços type changes the log and help identifier; every other type keeps the
        ' default set on the field.
        If Tipo_OS = Classe_Saida_Tela_Ordem_Servico_Lancamento.Enumerador_Tela_Ordem_Servico_Lancamento.Serviços Then
            _Tela_Enum = S9_Ambiente.Enumerador.Tela_Origem_Logs.Enum_Movimentos_Ordens_De_Servicos_Servicos
        End If

        Me.Controlador = New Classe_Saida_Tela_Ordem_Servico_Lancamento(Tipo_OS)
        Me.Controlador.Nova_Linha()

        '' ABA GERAL
        _UC_Geral = Me.Slider_Menu.Retorna_UserControl(Of ServiceOrderEntryControl)()
        ' Tela_Pai lets each tab control call back into this screen, for example to reach the
        ' controller or the other tabs.
        Me._UC_Geral.Tela_Pai = Me

        '' ABA SERVIÇOS
        _UC_Servicos = Me.Slider_Menu.Retorna_UserControl(Of UC_Movimento_Ordem_Servico_Lancamento_Servicos)()
        Me._UC_Servicos.Tela_Pai = Me

        '' ABA PROBLEMAS
        _UC_Problema = Me.Slider_Menu.Retorna_UserControl(Of UC_Movimento_Ordem_Servico_Lancamento_Problemas)()
        Me._UC_Problema.Tela_Pai = Me

        Me._DChecker = New DirtyChecker()

        ' The DirtyChecker is configured and started before DataContext is set, with its
        ' ItemsSourceChanged check switched off.
        Me._DChecker.Verificar_ItemsSourceChanged = False

        Me._DChecker.Container = Me.Grid_Conteudo

        Me._DChecker.Start()

        ' Raises a change notification for Habilita_Desconto_Aba_Servico before the binding source
        ' is attached. DataContext is assigned last, once the controller and tabs are ready.
        Me.Controlador.Envia_Propriedade_Alterada("Habilita_Desconto_Aba_Servico")

        Me.DataContext = Me.Controlador
    End Sub

    Private Sub Tela_Movimento_Ordem_Servico_Lancamento_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' VB static locals in an instance method are kept per instance. Loaded can fire again when
        ' the element is re-added to the tree, for example after docking changes, and this flag
        ' limits the initial focus to the first time.
        Static _focusSet As Boolean = False

        If _focusSet Then Exit Sub

        _focusSet = True

        Me.UC_Geral.Cliente_Busca.Focus()
    End Sub

#End Region

#Region "Eventos"

#Region "Botões de Controle de Tela"

    Private Sub Botoes_Controle_Tela_Antes_Fechar(sender As Object, e As JaltaRioControls.ControleTelaEventArgs) Handles Botoes_Controle_Tela.Antes_Fechar
        ' Cancelar is the inverse of the DirtyChecker's answer: closing stops when the user
        ' chooses to keep unsaved edits.
        e.Cancelar = Not Me._DChecker.Confirma_Cancelar_Alteracoes(Me.B_Gravar)

        ' Only when the close goes ahead is the checkout controller, if one exists, told that this
        ' order was closed, using the current line's Ordem.
        If e.Cancelar = False AndAlso Me.Controlador.Controlador_Checkout IsNot Nothing Then
            Me.Controlador.Controlador_Checkout.Fechou_Movimento(Me.Controlador.Linha.Ordem)
        End If
    End Sub

    Private Sub Botoes_Controle_Tela_Depois_Desacoplar() Handles Botoes_Controle_Tela.Depois_Desacoplar
        ' Passing True makes Mostra_Balao_Desacoplar take its hide branch, so the balloon and its
        ' timer go away once the screen is undocked.
        Me.Mostra_Balao_Desacoplar(True)
    End Sub

#End Region

#Region "Botões Menu Opções Os"

    Private Async Sub B_Manutencao_Click(sender As Object, e As RoutedEventArgs) Handles B_Manutencao.Click
        ' Opens a maintenance search bound to this screen's service-order line, then loads that
        ' record into the search's own controller on a worker task, using Ordem_Movimento.
        Dim _Busca_Simples_Drawback As New Tela_Busca_Simples(Of S9DbContext, Movimento, Movimento, Classe_Saida_Tela_Ordem_Servico_Manutencao, Tela_Movimento_Ordem_Servico_Manutencao)(Me.Tela_Raiz, Me.Tela_Em_Si, Me.Controlador.Controlador_Movimento_Ordem_Servico.Linha)

        ' The handler below is attached only after this load finishes, so property changes raised
        ' during the load are not relayed back.
        Await Task.Run(Sub() _Busca_Simples_Drawback.Controlador.Acha1(Me.Controlador.Controlador_Movimento_Ordem_Servico.Linha.Ordem_Movimento, Nothing, False))

        ' Relays a credit created in the maintenance screen. A change is copied only when the
        ' property name matches Ordem_Credito_Cli_For in any letter case, both screens hold the
        ' same Ordem, and the new credit order is not 0. After copying, the credit value is
        ' refilled.
        AddHandler _Busca_Simples_Drawback.Controlador.Controlador_Movimento_Ordem_Servico_Credito.PropertyChanged,
            Sub(o As Object, a As PropertyChangedEventArgs)
                If a.PropertyName.ToLower() = "ordem_credito_cli_for" AndAlso _Busca_Simples_Drawback.Controlador.Controlador_Movimento_Ordem_Servico.Linha.Ordem = Me.Controlador.Controlador_Movimento_Ordem_Servico.Linha.Ordem AndAlso _Busca_Simples_Drawback.Controlador.Controlador_Movimento_Ordem_Servico.Linha.Ordem_Credito_Cli_For <> 0 Then
                    Me.Controlador.Controlador_Movimento_Ordem_Servico.Linha.Ordem_Credito_Cli_For = _Busca_Simples_Drawback.Controlador.Controlador_Movimento_Ordem_Servico.Linha.Ordem_Credito_Cli_For
                    Me.Controlador.Controlador_Movimento_Ordem_Servico.Preencher_Valor_Credito_Gerado_Movimento()
                End If
            End Sub

    End Sub

    Private Sub Menu_Opcoes_OS_Click_1(sender As Object, e As RoutedEventArgs)
        ' Retorna_Menu_Clicado turns the clicked element into a menu name. Names not listed below
        ' are ignored.
        Dim Menu_Selecionado As String = S9_Funcoes.Funcoes.Menus.Retorna_Menu_Clicado(e.OriginalSource)

        Select Case Menu_Selecionado
            Case "MENU_CONFIGURAR_TELA"
                ' Product orders are checked against LANCAMENTO_ORDEM_SERVICO; any other type, or
                ' a missing controller, is checked against LANCAMENTO_ORDEM_SERVICO_2.
                If Controlador IsNot Nothing AndAlso Controlador.Tipo = Classe_Saida_Tela_Ordem_Servico_Lancamento.Enumerador_Tela_Ordem_Servico_Lancamento.Produtos Then
                    Me._Permite_Abrir_Configuracao = S9_Classes.Classe_Permissoes_Telas_Configuracao.LANCAMENTO_ORDEM_SERVICO
                Else
                    Me._Permite_Abrir_Configuracao = S9_Classes.Classe_Permissoes_Telas_Configuracao.LANCAMENTO_ORDEM_SERVICO_2
                End If

                If Not Me._Permite_Abrir_Configuracao Then
                    S9_Funcoes.Dialogo.Exibir(Me.Tela_Raiz,
                                                 Me.Tela_Em_Si,
                                                  "Atenção",
                                                  "O funcionário '" & S9_Ambiente.Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para abrir a tela de configurações.",
                                                 Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Padrão, Nothing,
                                                 Me.B_Novo)

                    Exit Sub
                End If

                ' Tela_Pai lets the configuration screen reach back and close itself through
                ' Remove_Tela_Configuracoes_Ordem_Servico.
                Me._Tela_Configuracao_Ordem_Servico = New Tela_Movimento_Ordem_Servico_Lancamento_Configuracoes()

                Me._Tela_Configuracao_Ordem_Servico.Tela_Pai = Me

                S9_Funcoes.Modulo_Animacoes.Exibir_Tela(Me._Tela_Configuracao_Ordem_Servico, Me.Tela_Raiz, Me.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing)

            Case "B_IMPRIMIR_ORDEM_ATENDIMENTO"

                ' An Ordem of 0 means the line was never saved or loaded, so there is nothing to
                ' print yet.
                If Controlador.Linha.Ordem = 0 Then
                    S9_Funcoes.Dialogo.Exibir(Me.Tela_Raiz,
                                            Me.Tela_Em_Si,
                                            "Atenção",
                                                 "Encontre ou grave uma O.S. antes.",
                                                 Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Padrão, Nothing, Me.B_Manutencao)

                    Exit Sub

                End If

                Dim Ordem_Atendimento As New UC_Movimento_Ordem_Servico_Ordem_Atendimento(Controlador.Linha.Ordem)

                ' When the attendance-order overlay closes, focus returns to the customer search.
                AddHandler Ordem_Atendimento.Fechou_Tela, Sub()
                                                              Me.UC_Geral.Cliente_Busca.Focus()
                                                          End Sub

                S9_Funcoes.Modulo_Animacoes.Exibir_Tela(Ordem_Atendimento, Me.Tela_Raiz, Me.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing)

        End Select
    End Sub

#Region "Buscas de Tickets"

    Private Sub B_Ticket_Click(sender As Object, e As RoutedEventArgs) Handles B_Ticket.Click
        Me.B_Imprimir_Ticket_Click()
    End Sub


    ''' <summary>
    ''' Handles mouse release on the ticket item and is also called by the B_Ticket click. An
    ''' unsaved order is refused before the layout search opens.
    ''' </summary>
    Private Sub B_Imprimir_Ticket_Click() Handles B_Imprimir_Ticket.MouseUp
        If Controlador.Linha.Ordem = 0 Then
            S9_Funcoes.Dialogo.Exibir(Me.Tela_Raiz,
                             Me.Tela_Em_Si,
                             "Atenção",
                             "Encontre ou grave uma O.S. antes.",
                             Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Padrão)

            Exit Sub

        End If

        ' Reads the stored code of the dot-matrix ticket layout type. The layout search below
        ' lists only layouts whose Tipo_Layout equals that code, showing Nome, Ordem and
        ' Formato_Layout.
        Dim Ordem_Layout As String = JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Layout_Configuravel.Enum_Tipos_Layout.Ticket_Matricial)

        Dim busca_basico_ticket = New Tela_Busca_Basicos(Of Layout_Impressao, Layout_Impressao)(Me.Tela_Raiz, Me.Tela_Em_Si, "Layouts de Ticket - Busca",
                     Me.UC_Geral.Cliente_Busca, Nothing, "", Nothing, Function(F) F.Tipo_Layout = Ordem_Layout, New String() {"Nome",
                                                                                                "Ordem", "Formato_Layout"}, "", New String() {"Nome"},
                     Nothing, New Thickness(), Me.UC_Geral.Cliente_Busca)


        ' The chosen layout is handled in Busca_Basico_Ticket_Selecionou_Entidade.
        AddHandler busca_basico_ticket.Selecionou_Entidade, AddressOf Busca_Basico_Ticket_Selecionou_Entidade

    End Sub

    ''' <summary>
    ''' A null list ends here without printing. Otherwise only the first selected layout is used,
    ''' and an empty list ends with FirstOrDefault returning Nothing.
    ''' </summary>
    Private Sub Busca_Basico_Ticket_Selecionou_Entidade(Entidades_Selecionadas As List(Of Layout_Impressao))
        If Entidades_Selecionadas Is Nothing Then Exit Sub

        Dim Entidade As Layout_Impressao = Entidades_Selecionadas.FirstOrDefault

        If Entidade IsNot Nothing Then
            Dim ordem_layout As Integer = Entidade.Ordem

            ' A Formato_Layout of exactly "M" marks a dot-matrix ticket; any other value,
            ' including empty, gives False.
            Dim ticket_matricial As Boolean = If(Entidade.Formato_Layout = "M", True, False)

            Impressao_Ticket_Customizada(ordem_layout, ticket_matricial)
        End If
    End Sub

    ''' <summary>
    ''' Shows a spinner over the screen. If showing it throws, the spinner is hidden again and the
    ''' exception message is shown in a dialog.
    ''' </summary>
    Private Sub Impressao_Ticket_Customizada(Ordem_Layout As Integer, Ticket_Matricial As Boolean)


        Dim Espera_Circular As New Espera_Circular()

        Try


            S9_Funcoes.Modulo_Animacoes.Exibir_Tela(Espera_Circular, Me.Tela_Raiz, Me.Tela_Em_Si, False, 300, 0, True,
                                                    Sub()
                                                    End Sub)

        Catch ex As Exception

            S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Espera_Circular, 300, 0, True)

            S9_Funcoes.Dialogo.Exibir(Me.Tela_Raiz,
                                                 Me.Tela_Em_Si,
                                                  "Atenção",
                                                 ex.Message,
                                                 Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Padrão)

        End Try
    End Sub

#End Region

#Region "Extrato da OS"

    ''' <summary>
    ''' Printing the statement needs a saved order with no pending edits, because the report is read
    ''' from stored data by Ordem.
    ''' </summary>
    Private Sub B_Imprimir_Extrato_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Imprimir_Extrato.MouseUp
        If Controlador.Linha.Ordem = 0 Then
            S9_Funcoes.Dialogo.Exibir(Me.Tela_Raiz,
                                             Me.Tela_Em_Si,
                                             "Atenção",
                                             "Encontre ou grave uma O.S. antes.",
                                             Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Padrão)

            Exit Sub

        End If

        If Me._DChecker.IsDirty Then
            S9_Funcoes.Dialogo.Exibir(Me.Tela_Raiz,
                                             Me.Tela_Em_Si,
                                             "Atenção",
                                             "Existem alterações não gravadas. Grave antes de imprimir.",
                                             Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Padrão)

            Exit Sub
        End If

        ' The report controller is built from the service-order line's Ordem and the general
        ' configuration. Pesquisar_Ordem_Servico reports back through Pesquisa_Concluida, where
        ' the report is opened.
        Me._Controlador_Extrato_OS = New Classe_OS_Extrato_Relatorio(Me.Controlador.Controlador_Movimento_Ordem_Servico.Linha.Ordem, Me.Controlador.Controlador_Configuracao_Geral)
        Me._Controlador_Extrato_OS.Pesquisar_Ordem_Servico(False)
    End Sub


    Private Sub _Controlador_Extrato_OS_Pesquisa_Concluida(sender As Object, e As Pesquisa_ConcluidaEventArgs) Handles _Controlador_Extrato_OS.Pesquisa_Concluida
        ' Marks the event as handled. When the search failed, its message is shown, and closing
        ' the dialog moves focus to the next control.
        e.Handled = True

        If e.Exception IsNot Nothing Then
            S9_Funcoes.Dialogo.Exibir(Me.Tela_Raiz,
                                                Me.Tela_Em_Si,
                                                "Atenção",
                                                e.Exception.Message,
                                                Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Padrão, Nothing,
                                                 Nothing, Sub() Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next)))
            Exit Sub
        End If

        Dim Espera_Circular As New Espera_Circular()
        ' The report is opened from the spinner's shown callback and queued again on the
        ' dispatcher. Errors from Abrir_Relatorio are shown in an "Erro" dialog that returns focus
        ' to B_Gravar.
        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(Espera_Circular, Me.Tela_Raiz, Me.Tela_Em_Si, False, 100, 0, True, Sub()
                                                                                                                       Dim Logotipo As String = ""
                                                                                                                       Logotipo = S9_Ambiente.Ambiente.Filial_Atual.Instancia.Logotipo_Pequena
                                                                                                                       Dispatcher.BeginInvoke(Sub()
                                                                                                                                                  Try

                                                                                                                                                      Me._Controlador_Extrato_OS.Abrir_Relatorio()

                                                                                                                                                  Catch ex As Exception

                                                                                                                                                      S9_Funcoes.Dialogo.Exibir(Me.Tela_Raiz,
                                                         Me.Tela_Em_Si,
                                                          "Erro",
                                                         ex.Message,
                                                         Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Padrão, Nothing,
                                                          Me.B_Gravar)

                                                                                                                                                  End Try

                                                                                                                                              End Sub)
                                                                                                                   End Sub, Nothing, True)

    End Sub


#End Region

#End Region

#Region "Menu Geral"

    ''' <summary>
    ''' Chooses which save button is visible for the selected tab, but only while the order is new.
    ''' A saved order keeps the buttons Editar chose.
    ''' </summary>
    Private Sub Slider_Menu_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles Slider_Menu.SelectionChanged

        '' Abaixo faz as validações da função de gravar e seleciona os botões.

        If Me.Controlador.Linha.Ordem <> 0 Then Exit Sub

        ' First tab: B_Gravar, which validates and moves to the next tab.
        If Slider_Menu.SelectedIndex = 0 Then
            JaltaRio_Funcoes.Visibilidade.SetVisibilidade_Atual(Me.B_Gravar, Visibility.Visible)

            JaltaRio_Funcoes.Visibilidade.SetVisibilidade_Atual(Me.B_Gravar_2, Visibility.Hidden)

        ElseIf Slider_Menu.SelectedIndex = 1 Then

            ' Second tab: type "V" switches to B_Gravar_2 and type "D" to B_Gravar. For any other
            ' Tipo_Geral the buttons stay as they were.
            If Controlador.Controlador_Movimento_Ordem_Servico.Linha.Tipo_Geral = "V" Then

                JaltaRio_Funcoes.Visibilidade.SetVisibilidade_Atual(Me.B_Gravar, Visibility.Hidden)

                JaltaRio_Funcoes.Visibilidade.SetVisibilidade_Atual(Me.B_Gravar_2, Visibility.Visible)


            ElseIf Controlador.Controlador_Movimento_Ordem_Servico.Linha.Tipo_Geral = "D" Then
                JaltaRio_Funcoes.Visibilidade.SetVisibilidade_Atual(Me.B_Gravar, Visibility.Visible)

                JaltaRio_Funcoes.Visibilidade.SetVisibilidade_Atual(Me.B_Gravar_2, Visibility.Hidden)
            End If

        Else
            'SELEÇÃO DA ABA PROBLEMA E SERVIÇOS
            Me.Inicializa_Linha_Item()
            JaltaRio_Funcoes.Visibilidade.SetVisibilidade_Atual(Me.B_Gravar, Visibility.Hidden)
            JaltaRio_Funcoes.Visibilidade.SetVisibilidade_Atual(Me.B_Gravar_2, Visibility.Visible)

        End If


        ' Because of the early exit above, the undock balloon is updated only for new orders.
        Mostra_Balao_Desacoplar()
    End Sub

#End Region

#End Region

#Region "Funções Gerais"

    Private Sub B_Novo_Click() Handles B_Novo.Click
        Me.Novo()
    End Sub

#Region "Novo / Editar"

    Private Sub B_Buscar_Click() Handles B_Buscar.Click
        ' Finding orders is blocked by permission; the dialog returns focus to B_Buscar.
        If Me.Controlador.Controlador_Permissoes.NAO_PODE_ENCONTRAR Then
            S9_Funcoes.Dialogo.Exibir(Me.Tela_Raiz,
                                Me.Tela_Em_Si,
                                "Atenção",
                                "O funcionário '" & S9_Ambiente.Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para encontrar Ordens de Serviço.",
                                Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Padrão, Nothing,
                                Me.B_Buscar)
            Exit Sub
        End If

        ' The search shares this screen's controller. Assigning the WithEvents field attaches its
        ' Selecionou_Item and Fechou_Tela handlers.
        Me._Tela_Busca_Ordem_Servico = New Tela_Movimento_Ordem_Servico_Buscas(Me.Tela_Raiz, Me.Tela_Em_Si, Me.Controlador)

        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(Me._Tela_Busca_Ordem_Servico, Me.Tela_Raiz, Me.Tela_Em_Si, True, 300, 0, True)
    End Sub


    Private Sub _Tela_Busca_Ordem_Servico_Selecionou_Item(Entidade_Selecionada As Movimento_Ordem_Servico_Detalhe) Handles _Tela_Busca_Ordem_Servico.Selecionou_Item
        ' The flag shows whether the search was opened by the Copy button or the Find button.
        If Me._Copiar_OS = True Then

            Me.Copiar_OS(Entidade_Selecionada)

            Me._Copiar_OS = False

        Else

            ' Novo clears the screen, asking about unsaved changes. The chosen order is loaded by
            ' its Ordem only when the screen was actually cleared.
            Me.Novo()

            ' The test repeats Novo's two checks: a refusal inside Novo leaves the DirtyChecker
            ' dirty or the item count different from the original count, so the chosen order is
            ' not loaded.
            If Not Me._DChecker.IsDirty AndAlso Me.Controlador.Controlador_Itens.Qtde_Original_Itens = Me.Controlador.Controlador_Itens.Lista_Sem_Excluidos.Count Then
                Me.Editar(Entidade_Selecionada.Ordem)
            End If

            Me.Remove_Tela_Busca_Ordem_Servico()

        End If

    End Sub

    Private Sub _Tela_Busca_Ordem_Servico_Fechou_Tela() Handles _Tela_Busca_Ordem_Servico.Fechou_Tela
        S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Me._Tela_Busca_Ordem_Servico, 300, 0, True,
                                                  Sub()
                                                      Me.B_Buscar.Focus()
                                                  End Sub)

        ' Clearing the field detaches the overlay's event handlers.
        Me._Tela_Busca_Ordem_Servico = Nothing

    End Sub

    ''' <summary>
    ''' The exception passed in is not examined here. The spinner is hidden on the dispatcher and
    ''' focus goes to B_Novo.
    ''' </summary>
    Private Sub _Controlador_Gravacao_Concluida(Erro As Exception) Handles _Controlador.Gravacao_Concluida
        Dispatcher.BeginInvoke(Sub()
                                   S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(_Espera_Gravar_OS, 300, 0, True, Sub() Me.B_Novo.Focus())
                                   ' Resetting the spinner field returns
                                   ' B_Gravar_2_Valida_Gravacao to its first pass for the next
                                   ' save.
                                   Me._Espera_Gravar_OS = Nothing
                               End Sub)
    End Sub

#Region "Copiar OS"

    Private Sub B_Copiar_OS_MouseUp(sender As Object, e As RoutedEventArgs) Handles B_Copiar_OS.MouseUp
        ' Copying needs an empty screen: a loaded order (Ordem not 0) must be cleared with Novo
        ' first.
        If Controlador.Linha.Ordem <> 0 Then
            S9_Funcoes.Dialogo.Exibir(Me.Tela_Raiz,
                                         Me.Tela_Em_Si,
                                         "Atenção",
                                         "Antes de copiar uma O.S., pressione o botão Novo para limpar a tela.",
                                         Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Padrão, Nothing,
                                            Me.B_Novo)

            Exit Sub
        End If

        If Me.Controlador.Controlador_Permissoes.NAO_PODE_ENCONTRAR Then
            S9_Funcoes.Dialogo.Exibir(Me.Tela_Raiz,
                                Me.Tela_Em_Si,
                                "Atenção",
                                "O funcionário '" & S9_Ambiente.Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para encontrar Ordens de Serviço.",
                                Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Padrão, Nothing,
                                Me.B_Buscar)
            Exit Sub
        End If

        ' The flag is set before the search opens, so its Selecionou_Item takes the copy path.
        Me._Copiar_OS = True
        Me._Tela_Busca_Ordem_Servico = New Tela_Movimento_Ordem_Servico_Buscas(Me.Tela_Raiz, Me.Tela_Em_Si, Me.Controlador)

        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(Me._Tela_Busca_Ordem_Servico, Me.Tela_Raiz, Me.Tela_Em_Si, True, 300, 0, True)

    End Sub

#End Region

#End Region

#Region "Está Alterando Algo"

    ''' <summary>
    ''' Opens the order-number overlay, behind the same find permission as B_Buscar.
    ''' </summary>
    Private Sub B_Pesquisar_OS_Sequencia_Click(sender As Object, e As RoutedEventArgs) Handles B_Pesquisar_OS_Sequencia.Click

        If Me.Controlador.Controlador_Permissoes.NAO_PODE_ENCONTRAR Then
            S9_Funcoes.Dialogo.Exibir(Me.Tela_Raiz,
                                Me.Tela_Em_Si,
                                "Atenção",
                                "O funcionário '" & S9_Ambiente.Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para encontrar Ordens de Serviço.",
                                Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Padrão, Nothing,
                                Me.B_Buscar)
            Exit Sub
        End If


        Me._Tela_Pesquisa_OS = New Tela_Movimento_Ordem_Servico_Retorna_Sequencia


        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(Me._Tela_Pesquisa_OS, Me.Tela_Raiz, Me.Tela_Em_Si, True, 300, 0, True)

    End Sub


    Private Sub _Tela_Pesquisa_OS_Concluido(Sequencia As Integer) Handles _Tela_Pesquisa_OS.Concluido

        ' True, True: look up by order number through Acha1_Numero and select the first tab
        ' afterwards. Editar is not awaited, so the overlay is hidden while the load continues.
        Me.Editar(Sequencia, True, True)


        S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Me._Tela_Pesquisa_OS, 300, 0, True, Sub() Me.UC_Geral.Cliente_Busca.Focus())

        Me._Tela_Pesquisa_OS = Nothing

    End Sub

    ''' <summary>
    ''' Closing without a number just hides the overlay, returns focus to the customer search and
    ''' drops the handlers.
    ''' </summary>
    Private Sub _Tela_Pesquisa_OS_Fechar() Handles _Tela_Pesquisa_OS.Fechar

        S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Me._Tela_Pesquisa_OS, 300, 0, True, Sub() Me.UC_Geral.Cliente_Busca.Focus())

        Me._Tela_Pesquisa_OS = Nothing

    End Sub


#End Region

#Region "Gravação"

    Private Sub _DChecker_DirtyChanged(sender As DependencyObject, e As DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        ' Both save buttons are enabled exactly while there are unsaved edits, and disabled again
        ' when the DirtyChecker is restarted after a load or save.
        Me.B_Gravar_2.IsEnabled = e.Dirty
        Me.B_Gravar.IsEnabled = e.Dirty
    End Sub


    ''' <summary>
    ''' Runs before B_Gravar_2 acts. Lock_Item passes through unchanged. Excluir is refused for an
    ''' order with no Ordem. Gravar runs in two passes, told apart by _Espera_Gravar_OS.
    ''' </summary>
    Private Async Sub B_Gravar_2_Valida_Gravacao(sender As Object, e As Valida_GravacaoEventArgs) Handles B_Gravar_2.Valida_Gravacao
        Select Case e.Operacao
            Case Valida_GravacaoEventArgs.enumTipoOperacao.Lock_Item
                Exit Sub

            Case Valida_GravacaoEventArgs.enumTipoOperacao.Excluir
                If Me.Controlador.Controlador_Movimento_Ordem_Servico.Linha.Ordem = 0 Then
                    e.Valida_Gravacao = False
                    Exit Sub
                End If

                Exit Sub

            Case Valida_GravacaoEventArgs.enumTipoOperacao.Gravar

                ' Second pass, from the spinner's shown callback: the order is written through the controller, whose
                ' Gravacao_Concluida hides the spinner; the written values become the clean baseline.
                If Me._Espera_Gravar_OS IsNot Nothing Then
                    Try
                        Me.Controlador.Gravar()
                        ' Runs only when Gravar returns without an exception. On an error,
                        ' Ocorreu_Erro is set and the message is shown, with focus going back to
                        ' B_Gravar_2.
                        Me._DChecker.Start()
                    Catch ex As Exception
                        e.Ocorreu_Erro = True
                        S9_Funcoes.Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Padrão, Nothing, Me.B_Gravar_2)
                    End Try
                    Exit Sub
                End If

                ' Links the service-order record to the header: it takes the header's current
                ' Ordem, which is 0 for an order not yet written.
                Me.Controlador.Controlador_Movimento_Ordem_Servico.Linha.Ordem_Movimento = Me.Controlador.Linha.Ordem


                ' Focus is parked on a field of the current step before validation runs, and
                ' dialogs below return it from there.
                If Me.B_Gravar.Visibility = Visibility.Visible Then
                    Me._UC_Geral.Cliente_Busca.Focus()
                Else
                    Me._UC_Problema.Problema_Box1.Focus()
                End If

                ' What the general tab requires (the customer first) holds from every tab: a refusal is shown on the
                ' general tab, as B_Gravar shows it there, and nothing is written.
                Try
                    Me.Controlador.Validar_Dados_Aba_Geral()
                Catch ex As Exception
                    e.Ocorreu_Erro = True
                    Me.Aba_Geral.IsSelected = True
                    ' For a new order, B_Gravar_Valida_Gravacao runs the validation again on the
                    ' now-selected general tab, marking the field at fault. A saved order would
                    ' make that method exit at once, so the message is shown directly instead.
                    If Me.Controlador.Linha.Ordem = 0 Then
                        B_Gravar_Valida_Gravacao()
                    Else
                        S9_Funcoes.Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Padrão, Nothing, Me.UC_Geral.Cliente_Busca)
                    End If
                    Exit Sub
                End Try

                ' Stops this first pass: the button performs nothing now, and the real write
                ' happens when Gravar is called again from the spinner callback.
                e.Valida_Gravacao = False

                ' A non-Nothing spinner is what makes the repeated call take the writing branch
                ' above.
                Me._Espera_Gravar_OS = New Espera_Circular()

                S9_Funcoes.Modulo_Animacoes.Exibir_Tela(Me._Espera_Gravar_OS, Me.Tela_Raiz, Me.Tela_Em_Si, True,
                                                        300, 0, True, Sub()
                                                                          Me.B_Gravar_2.Gravar()

                                                                      End Sub, Nothing)

                Exit Sub
        End Select
    End Sub

#End Region

#Region "Outras Funções"

    Private Sub Tela_Movimento_Ordem_Servico_Lancamento_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Every key is marked handled up front, and Case Else gives back the keys this screen does
        ' not use.
        e.Handled = True
        Select Case e.Key
            Case Key.F1 '' Ajuda

                S9_Utilitarios_Dados.Arquivos_Ajuda.Abrir_Ajuda(Me.Tela_Enum)

            Case Key.F2 '' Grava

                ' F2 on the problems or services tab, for an order whose Tipo_Geral is not the
                ' product code, saves through B_Gravar_2. Otherwise whichever save button is
                ' visible and enabled is used, with B_Gravar checked first.
                If (Aba_Problemas.IsSelected Or Aba_Servicos_Utilizar.IsSelected) And Me.Controlador.Controlador_Movimento_Ordem_Servico.Linha.Tipo_Geral <> JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Movimento.Tipo_Geral_Ordem_Servico.Produto) Then

                    If Me.B_Gravar_2.IsEnabled Then
                        Me.B_Gravar_2.Focus()
                        Me.B_Gravar_2.Gravar()
                    End If

                ElseIf Me.B_Gravar.Visibility = Visibility.Visible AndAlso Me.B_Gravar.IsEnabled Then
                    Me.B_Gravar.Focus()

                    ' Calls the same routine as a B_Gravar click, which validates and advances a
                    ' new order.
                    B_Gravar_Valida_Gravacao()
                ElseIf Me.B_Gravar_2.Visibility = Visibility.Visible AndAlso Me.B_Gravar_2.IsEnabled Then
                    Me.B_Gravar_2.Focus()
                    Me.B_Gravar_2.Gravar()
                End If

            Case Key.F5 '' Novo

                If Me.B_Novo.IsEnabled Then
                    Me.B_Novo.Focus()
                    Me.B_Novo_Click()
                End If

            Case Key.F6 '' Agendamento

                If Me.B_Agendamento.IsEnabled Then
                    Me.B_Agendamento.Focus()
                    Me.B_Agendamento_Click()
                End If

            Case Key.F11 '' Buscar

                If Me.B_Buscar.IsEnabled Then
                    Me.B_Buscar.Focus()
                    Me.B_Buscar_Click()
                End If

            Case Key.Escape '' Fechar
                ' Escape closes only while the screen is enabled, for example not while it is
                ' disabled behind a modal.
                If IsEnabled Then
                    Botoes_Controle_Tela.Fechar()
                End If

            Case Else
                e.Handled = False

        End Select
    End Sub

    ''' <summary>
    ''' Advances a new order rather than writing it; a saved order (Ordem not 0) exits at once. What
    ''' it does depends on the selected tab and on Tipo_Geral.
    ''' </summary>
    Private Sub B_Gravar_Valida_Gravacao() Handles B_Gravar.Click
        If Me.Controlador.Linha.Ordem <> 0 Then
            Exit Sub
        End If

        If Me.Aba_Geral.IsSelected Then

            ' Defaults for the error path: the general tab and the B_Gravar button. A field error
            ' below replaces them with the field's tab and control.
            Dim _Aba_Erro As JaltaRioSliderItem = Me.Aba_Geral
            Dim _Controle_Foco As Control = Me.B_Gravar

            ' The message starts empty and is replaced by the exception's text in either catch.
            Const _Mensagem_Erro_Padrao As String = ""
            Dim _Mensagem_Erro As String = _Mensagem_Erro_Padrao

            Try
                Me.Controlador.Validar_Dados_Aba_Geral()

                ' After a valid general tab, type "V" moves to problems with B_Gravar_2, type "S"
                ' moves to services with B_Gravar_2, and any other type moves to problems keeping
                ' B_Gravar.
                If Me.Controlador.Controlador_Movimento_Ordem_Servico.Linha.Tipo_Geral = "V" Then

                    Me.Aba_Problemas.IsSelected = True

                    JaltaRio_Funcoes.Visibilidade.SetVisibilidade_Atual(Me.B_Gravar, Visibility.Hidden)

                    JaltaRio_Funcoes.Visibilidade.SetVisibilidade_Atual(Me.B_Gravar_2, Visibility.Visible)

                ElseIf Me.Controlador.Controlador_Movimento_Ordem_Servico.Linha.Tipo_Geral = "S" Then

                    Me.Aba_Servicos_Utilizar.IsSelected = True

                    JaltaRio_Funcoes.Visibilidade.SetVisibilidade_Atual(Me.B_Gravar, Visibility.Hidden)

                    JaltaRio_Funcoes.Visibilidade.SetVisibilidade_Atual(Me.B_Gravar_2, Visibility.Visible)
                Else
                    Me.Aba_Problemas.IsSelected = True

                    JaltaRio_Funcoes.Visibilidade.SetVisibilidade_Atual(Me.B_Gravar, Visibility.Visible)

                    JaltaRio_Funcoes.Visibilidade.SetVisibilidade_Atual(Me.B_Gravar_2, Visibility.Hidden)

                End If

                Exit Sub

            Catch ex As Excecoes.Validacao.Campo_Obrigatorio_Branco
                _Mensagem_Erro = ex.Message

                Select Case ex.Nome_Campo
                    Case "Cliente"
                        _Aba_Erro = Me.Aba_Geral
                        _Controle_Foco = Me.UC_Geral.Cliente_Busca
                        Me.UC_Geral.Cliente_Busca.Mensagem_Erro = ex.Message
                    Case "Produto"
                        _Aba_Erro = Me.Aba_Geral
                        _Controle_Foco = Me.UC_Geral.Combo_Produto_Sem_Cadastro
                        Me.UC_Geral.Combo_Produto_Sem_Cadastro.Mensagem_Erro = ex.Message

                    Case "Situação da O.S."
                        _Aba_Erro = Me.Aba_Geral
                        _Controle_Foco = Me.UC_Geral.Combo_Situacao
                        Me.UC_Geral.Combo_Situacao.Mensagem_Erro = ex.Message

                    Case "Tipo de O.S."
                        _Aba_Erro = Me.Aba_Geral
                        _Controle_Foco = Me.UC_Geral.Combo_Tipo
                        Me.UC_Geral.Combo_Tipo.Mensagem_Erro = ex.Message

                    Case "Detalhe 1"
                        ' Each occurrence of the literal "Detalhe 1" in the message is replaced by
                        ' the label configured as NOME_DETALHE1. Details 2 to 8 follow the same
                        ' rule with their own configured names.
                        _Mensagem_Erro = _Mensagem_Erro.Replace(ex.Nome_Campo, Me.Controlador.Controlador_Configuracao_Geral.NOME_DETALHE1)
                        _Aba_Erro = Me.Aba_Geral
                        _Controle_Foco = Me.UC_Geral.Detalhe_1_Text
                        Me.UC_Geral.Detalhe_1_Text.Mensagem_Erro = _Mensagem_Erro

                    Case "Detalhe 2"
                        _Mensagem_Erro = _Mensagem_Erro.Replace(ex.Nome_Campo, Me.Controlador.Controlador_Configuracao_Geral.NOME_DETALHE2)
                        _Aba_Erro = Me.Aba_Geral
                        _Controle_Foco = Me.UC_Geral.Detalhe_2_Text
                        Me.UC_Geral.Detalhe_2_Text.Mensagem_Erro = _Mensagem_Erro
                    Case "Detalhe 3"
                        _Mensagem_Erro = _Mensagem_Erro.Replace(ex.Nome_Campo, Me.Controlador.Controlador_Configuracao_Geral.NOME_DETALHE3)
                        _Aba_Erro = Me.Aba_Geral
                        _Controle_Foco = Me.UC_Geral.Detalhe_3_Text
                        Me.UC_Geral.Detalhe_3_Text.Mensagem_Erro = _Mensagem_Erro
                    Case "Detalhe 4"
                        _Mensagem_Erro = _Mensagem_Erro.Replace(ex.Nome_Campo, Me.Controlador.Controlador_Configuracao_Geral.NOME_DETALHE4)
                        _Aba_Erro = Me.Aba_Geral
                        _Controle_Foco = Me.UC_Geral.Detalhe_4_Text
                        Me.UC_Geral.Detalhe_4_Text.Mensagem_Erro = _Mensagem_Erro
                    Case "Detalhe 5"
                        _Mensagem_Erro = _Mensagem_Erro.Replace(ex.Nome_Campo, Me.Controlador.Controlador_Configuracao_Geral.NOME_DETALHE5)
                        _Aba_Erro = Me.Aba_Geral
                        _Controle_Foco = Me.UC_Geral.Detalhe_5_Text
                        Me.UC_Geral.Detalhe_5_Text.Mensagem_Erro = _Mensagem_Erro
                    Case "Detalhe 6"
                        _Mensagem_Erro = _Mensagem_Erro.Replace(ex.Nome_Campo, Me.Controlador.Controlador_Configuracao_Geral.NOME_DETALHE6)
                        _Aba_Erro = Me.Aba_Geral
                        _Controle_Foco = Me.UC_Geral.Detalhe_6_Text
                        Me.UC_Geral.Detalhe_6_Text.Mensagem_Erro = _Mensagem_Erro
                    Case "Detalhe 7"
                        _Mensagem_Erro = _Mensagem_Erro.Replace(ex.Nome_Campo, Me.Controlador.Controlador_Configuracao_Geral.NOME_DETALHE7)
                        _Aba_Erro = Me.Aba_Geral
                        _Controle_Foco = Me.UC_Geral.Detalhe_7_Text
                        Me.UC_Geral.Detalhe_7_Text.Mensagem_Erro = _Mensagem_Erro
                    Case "Detalhe 8"
                        _Mensagem_Erro = _Mensagem_Erro.Replace(ex.Nome_Campo, Me.Controlador.Controlador_Configuracao_Geral.NOME_DETALHE8)
                        _Aba_Erro = Me.Aba_Geral
                        _Controle_Foco = Me.UC_Geral.Detalhe_8_Text
                        Me.UC_Geral.Detalhe_8_Text.Mensagem_Erro = _Mensagem_Erro

                End Select

            Catch ex As Exception
                _Mensagem_Erro = ex.Message
            End Try

            ' The failing tab is selected before the dialog. When the dialog closes,
            ' Seleciona_UserControl brings that tab's control forward and focuses the chosen
            ' control.
            _Aba_Erro.IsSelected = True

            S9_Funcoes.Dialogo.Exibir(Me.Tela_Raiz,
                                      Me.Tela_Em_Si,
                                      "Atenção",
                                      _Mensagem_Erro,
                                      Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Padrão, Nothing,
                                        Nothing, Sub() Me.Slider_Menu.Seleciona_UserControl(Of UserControl)(_Aba_Erro.UserControl, _Controle_Foco))

            Exit Sub
        ElseIf Me.Aba_Servicos_Utilizar.IsSelected Then

            ' On the services tab, only types "V" and "D" save from here; for any other type the
            ' call does nothing.
            Dim _Tipo_OS() = New String() {"V", "D"}

            If _Tipo_OS.Contains(Me.Controlador.Controlador_Movimento_Ordem_Servico.Linha.Tipo_Geral) Then

                Me.B_Gravar_2.Gravar()

            End If

        ElseIf Me.Aba_Problemas.IsSelected Then

            ' On the problems tab, type "V" saves; any other type moves on to the services tab
            ' first.
            If Me.Controlador.Controlador_Movimento_Ordem_Servico.Linha.Tipo_Geral = "V" Then

                Me.B_Gravar_2.Gravar()

            Else
                Me.Aba_Servicos_Utilizar.IsSelected = True
            End If
        End If

    End Sub

#End Region

    ''' <summary>
    ''' Scheduling needs the screen configuration to allow it and a saved order.
    ''' </summary>
    Private Sub B_Agendamento_Click() Handles B_Agendamento.Click
        If Not Me.Controlador.Controlador_Configuracao.PERMITE_AGENDAMENTO_OS Then
            S9_Funcoes.Dialogo.Exibir(Me.Tela_Raiz,
                                             Me.Tela_Em_Si,
                                             "Atenção",
                                             "A configuração dessa tela não permite lançar agendamento.",
                                             Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Padrão, Nothing,
                                                Me.B_Agendamento)

            Exit Sub
        End If


        If Me.Controlador.Linha.Ordem = 0 Then
            S9_Funcoes.Dialogo.Exibir(Me.Tela_Raiz,
                                             Me.Tela_Em_Si,
                                             "Atenção",
                                             "Encontre ou grave uma Ordem de Serviço.",
                                             Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Padrão, Nothing,
                                                Me.B_Agendamento)

            Exit Sub
        End If

        ' The appointment's title carries the order's Numero and its description comes from the
        ' controller. It defaults to the configured employee group and opens undocked through
        ' Menu_Pai.
        Dim Descricao_Agendamento As String = Me.Controlador.Retorna_Descricao_Agendamento()
        Dim Titulo_Agendamento As String = "Agendamento da OS " & Me.Controlador.Controlador_Movimento_Ordem_Servico.Linha.Numero
        Dim Tela_Compromisso As New Tela_Compromissos(Titulo_Agendamento, Descricao_Agendamento, Me.Controlador.Controlador_Configuracao.ORDEM_GRUPO_FUNCIONARIO_PADRAO)

        Tela_Compromisso.Configurar(Me.Menu_Pai, Me.Menu_Pai.Escritorio, "Compromissos - Agendamento de OS", False)
        Me.Menu_Pai.Desacoplar(Tela_Compromisso)
    End Sub

#Region "Busca Lateral"

#Region "Preparando_Para_Mover"

    ''' <summary>
    ''' Moving the side list is cancelled while it is disabled or while Editar is loading. If the
    ''' user agrees to drop edits, the DirtyChecker is paused, and the Editar started by
    ''' SelectionChanged restarts it.
    ''' </summary>
    Private Sub Busca_Lateral_Preparando_Para_Mover(sender As Object, ByRef e As Preparando_Para_MoverEventArgs) Handles Busca_Lateral.Preparando_Para_Mover
        If Not Me.Busca_Lateral.IsEnabled OrElse Me._Editando Then
            e.Cancelar_Mover = True
            Exit Sub
        End If

        e.Cancelar_Mover = Not Me._DChecker.Confirma_Cancelar_Alteracoes(Me.B_Gravar)

        If Not e.Cancelar_Mover Then
            Me._DChecker.Pausado = True
        End If
    End Sub

#End Region

    Private Sub Busca_Lateral_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles Busca_Lateral.SelectionChanged
        ' An index of -1 means nothing is selected, for example after Limpar, so there is nothing
        ' to load.
        If Me.Busca_Lateral.SelectedIndex = -1 Then Exit Sub

        '' Confere se o desenvolvedor quer deixar o usuário abandonar o Movimento.
        '' Agora o DirtyChecker confere se existe alteração feita pelo usuário, se não existir entende, que o mesmo pode editar outro Movimento. 

        If Not Me._DChecker.Confirma_Cancelar_Alteracoes(Me.B_Gravar) Then
            Exit Sub
        End If

        Dim _SelectedItem As Movimento_Ordem_Servico_Detalhe = Me.Busca_Lateral.SelectedItem

        ' No reload when the selected entry's Ordem_Movimento is the order already on screen.
        If Me.Controlador.Linha.Ordem = _SelectedItem.Ordem_Movimento Then Exit Sub

        ' Loads by the entry's Ordem, not by sequence number, and keeps the current tab selected.
        Me.Editar(_SelectedItem.Ordem, False, False)

    End Sub

#End Region

#Region "Sequencia Geral"

    ''' <summary>
    ''' A click on the sequence label is swallowed and focus moves to TextBlockExibicao_Sequencia
    ''' instead.
    ''' </summary>
    Private Sub TextBlock_Seq_Geral_PreviewMouseDown(sender As Object, e As RoutedEventArgs) Handles TextBlock_Seq_Geral.PreviewMouseDown
        Me.TextBlockExibicao_Sequencia.Focus()
        e.Handled = True
    End Sub

    Private Sub TextBox_Sequencia_Preview_MouseDown(sender As Object, e As RoutedEventArgs) Handles TextBox_Sequencia.PreviewMouseDown
        ' Mouse presses on the sequence box are swallowed before they reach it.
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Leaving the box with a number loads that order by sequence number and selects the first tab.
    ''' Empty text, or the number already loaded, does nothing.
    ''' </summary>
    Private Sub TextBox_Sequencia_LostFocus(sender As Object, e As RoutedEventArgs) Handles TextBox_Sequencia.LostFocus
        If String.IsNullOrEmpty(Me.TextBox_Sequencia.Text) Then Exit Sub

        If Not String.IsNullOrEmpty(Me.TextBox_Sequencia.Text) AndAlso CInt(Me.TextBox_Sequencia.Text) = Me.Controlador.Controlador_Movimento_Ordem_Servico.Linha.Numero Then Exit Sub

        Me.Editar(CInt(Me.TextBox_Sequencia.Text), True, True)
    End Sub

    Private Sub TextBox_Sequencia_PreviewTextInput(sender As Object, e As TextCompositionEventArgs) Handles TextBox_Sequencia.PreviewTextInput
        ' A character is rejected when Verifica_Tecla_Integer returns an empty string, which keeps
        ' the box numeric for the CInt calls in LostFocus.
        If S9_Funcoes.Funcoes.Verifica_Tecla_Integer(e.Text) = "" Then
            e.Handled = True
        End If
    End Sub

    Private Sub TextBox_Sequencia_KeyDown(sender As Object, e As KeyEventArgs) Handles TextBox_Sequencia.KeyDown
        ' Enter moves focus on, which raises LostFocus and so loads the number. Escape undoes the
        ' typing in place.
        If e.Key = Key.Enter Then
            e.Handled = True
            Me.TextBox_Sequencia.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
        ElseIf e.Key = Key.Escape Then
            e.Handled = True
            Me.TextBox_Sequencia.Undo()
        End If
    End Sub

#End Region

#Region "Botão de E-mail"

    Private Sub B_Email_Click(sender As Object, e As RoutedEventArgs) Handles B_Email.Click
        ' E-mail is gated by the Habilita_Corporate security flag, and then by the order being
        ' saved.
        If Not S9_Ambiente.Ambiente.Seguranca.Habilita_Corporate Then
            S9_Funcoes.Dialogo.Exibir(Me.Tela_Raiz,
                                      Me.Tela_Em_Si,
                                      "Atenção",
                                      S9_Ambiente.Ambiente.Sistema.Mensagem_Padrao_Para_Corporate,
                                      Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Padrão, Nothing, Relatorio.Retorno_Foco)
            Exit Sub
        End If

        If Me.Controlador.Linha.Ordem = 0 Then
            S9_Funcoes.Dialogo.Exibir(Me.Tela_Raiz,
                                         Me.Tela_Em_Si,
                                         "Atenção",
                                         "Encontre ou grave uma O.S. antes.",
                                         Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Padrão)

            Exit Sub
        End If

        ' The e-mail control wraps a Classe_Envio_Email_Ordens_Servico built on this screen's
        ' controller and returns focus to B_Email.
        Dim UC_Email = New UC_Enviar_Email(Of Classe_Envio_Email_Ordens_Servico)(Me.Tela_Raiz, Me.Tela_Em_Si, New Classe_Envio_Email_Ordens_Servico(Me.Controlador), "", S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Janela, Me.B_Email)

        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(UC_Email, Me.Tela_Raiz, Me.Tela_Em_Si, True, 300, 0, True)
    End Sub

#End Region

    ''' <summary>
    ''' Acts only while the screen is docked. On index 2, unless it is undocking, the balloon is
    ''' shown and a fresh 5000 ms timer hides it about five seconds later. Any other case hides the
    ''' balloon and drops the timer.
    ''' </summary>
    Private Sub Mostra_Balao_Desacoplar(Optional ByVal Desacoplando As Boolean = False)
        If Not Me.Acoplado Then Exit Sub

        If Me.Slider_Menu.SelectedIndex = 2 AndAlso Not Desacoplando Then

            JaltaRio_Funcoes.Extensoes_Opacidade.Exibir(Me.Balao_Desacoplar, 100, 0, Nothing, True)

            ' Any earlier timer is stopped and disposed first, so only one hide is pending and a
            ' new selection restarts the five-second count.
            If Me._Timer IsNot Nothing Then
                Me._Timer.Stop()
                Me._Timer.Dispose()
            End If

            Me._Timer = New System.Timers.Timer()

            Me._Timer.Interval = 5000

            Me._Timer.Start()

        Else

            JaltaRio_Funcoes.Extensoes_Opacidade.Ocultar(Me.Balao_Desacoplar, 100, 0, Nothing, True)

            If Me._Timer IsNot Nothing Then
                Me._Timer.Stop()
                Me._Timer = Nothing
            End If

        End If
    End Sub

    ''' <summary>
    ''' System.Timers.Timer raises Elapsed on a thread-pool thread, so the balloon is hidden through
    ''' the dispatcher. The timer is stopped because it would otherwise repeat every interval.
    ''' </summary>
    Private Sub _Timer_Elapsed(sender As Object, e As System.Timers.ElapsedEventArgs) Handles _Timer.Elapsed
        Dispatcher.BeginInvoke(Sub()
                                   JaltaRio_Funcoes.Extensoes_Opacidade.Ocultar(Me.Balao_Desacoplar, 100, 0, Nothing, True)
                               End Sub)

        Me._Timer.Stop()
        Me._Timer = Nothing
    End Sub

    ''' <summary>
    ''' Clears the screen for a new order after confirming that unsaved work may be lost. A pinned
    ''' customer is carried over to the new line.
    ''' </summary>
    Public Sub Novo()
        Dim _Cliente As Long
        Dim _Sequencia_Cliente As Integer

        Dim _Mensagem_Usuario As Boolean

        Dim _Perguntou As Boolean = False

        ' The customer is read before Nova_Linha replaces the line, so it can be restored when
        ' pinned.
        _Cliente = Me.Controlador.Codigo_Cli_For
        _Sequencia_Cliente = Me.Controlador.Ordem_Cli_For

        '' Pergunta ao Usuario se ele realmente deseja cancelar as alterações.
        If Me.Controlador.Controlador_Itens.Qtde_Original_Itens <> Me.Controlador.Controlador_Itens.Lista_Sem_Excluidos.Count Then

            ' A changed item count gets its own prompt; the answer "Não" (also the default) sets
            ' the flag that aborts Novo.
            _Mensagem_Usuario = S9_Funcoes.Dialogo_Modal.Mostrar("Atenção", "Existem alterações não gravadas. Deseja sair assim mesmo?", Me.B_Novo, {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não") = "Não"
            _Perguntou = True
        End If

        ' Without that prompt, the DirtyChecker decides; a refusal to drop edits also aborts.
        If Not _Perguntou Then
            _Mensagem_Usuario = Not _DChecker.Confirma_Cancelar_Alteracoes(Me.B_Gravar)
        End If

        If _Mensagem_Usuario Then Exit Sub

        Me.Esconde_Botoes_Detalhes()

        ' The DirtyChecker is paused while the line and the controls are reset, and started again
        ' at the end.
        Me._DChecker.Pausado = True

        Me.Controlador.Nova_Linha()
        ' With the customer pinned, the saved code and sequence are written back to the controller
        ' and the general tab, and focus goes to the product search. Otherwise focus goes to the
        ' customer search.
        If UC_Geral.Pinado_Cli_For Then
            Me.Controlador.Codigo_Cli_For = _Cliente
            Me.Controlador.Ordem_Cli_For = _Sequencia_Cliente
            Me._UC_Geral.Seta_Cliente(_Sequencia_Cliente, _Cliente)

            Me._UC_Geral.Produto_Busca.Focus()
        Else

            Me._UC_Geral.Cliente_Busca.Focus()

        End If

        ' Returns to the general tab with B_Gravar shown, clears error texts and empties the side
        ' list, so the screen looks as it does when first opened.
        Me.Slider_Menu.Seleciona_UserControl(Of ServiceOrderEntryControl)(Nothing, Nothing)

        JaltaRio_Funcoes.Visibilidade.SetVisibilidade_Atual(Me.B_Gravar, Visibility.Visible)

        JaltaRio_Funcoes.Visibilidade.SetVisibilidade_Atual(Me.B_Gravar_2, Visibility.Hidden)

        S9_Funcoes.Funcoes.Limpa_Mensagens_Erro(Me)

        Me.Busca_Lateral.Limpar(True)

        Me._DChecker.Start()

    End Sub

    Public Sub Esconde_Botoes_Detalhes()
        JaltaRio_Funcoes.Visibilidade.SetVisibilidade_Atual(Me.UC_Geral.B_Pesquisar_Detalhe1, Visibility.Hidden)
        JaltaRio_Funcoes.Visibilidade.SetVisibilidade_Atual(Me.UC_Geral.B_Pesquisar_Detalhe2, Visibility.Hidden)
        JaltaRio_Funcoes.Visibilidade.SetVisibilidade_Atual(Me.UC_Geral.B_Pesquisar_Detalhe3, Visibility.Hidden)
        JaltaRio_Funcoes.Visibilidade.SetVisibilidade_Atual(Me.UC_Geral.B_Pesquisar_Detalhe4, Visibility.Hidden)
        JaltaRio_Funcoes.Visibilidade.SetVisibilidade_Atual(Me.UC_Geral.B_Pesquisar_Detalhe5, Visibility.Hidden)
        JaltaRio_Funcoes.Visibilidade.SetVisibilidade_Atual(Me.UC_Geral.B_Pesquisar_Detalhe6, Visibility.Hidden)
        JaltaRio_Funcoes.Visibilidade.SetVisibilidade_Atual(Me.UC_Geral.B_Pesquisar_Detalhe7, Visibility.Hidden)
        JaltaRio_Funcoes.Visibilidade.SetVisibilidade_Atual(Me.UC_Geral.B_Pesquisar_Detalhe8, Visibility.Hidden)
    End Sub

    ''' <summary>
    ''' Copies the chosen order into the current screen on a worker task. Any error is shown, and
    ''' the spinner is hidden whether or not the copy failed.
    ''' </summary>
    Private Async Sub Copiar_OS(Entidade_Copiar As Movimento_Ordem_Servico_Detalhe)
        Me._Espera_Pesquisa = New Espera_Circular()

        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(Me._Espera_Pesquisa, Me.Tela_Raiz, Me.Tela_Em_Si, True, 300, 0, True)
        Try
            Await Task.Run(Sub() Me.Controlador.Copiar_OS(Entidade_Copiar))
        Catch ex As Exception
            S9_Funcoes.Dialogo.Exibir(Me.Tela_Raiz,
                                      Me.Tela_Em_Si,
                                      "Atenção",
                                      ex.Message,
                                      Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Padrão)
        End Try
        S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Me._Espera_Pesquisa, 300, 0, True)
    End Sub

    ''' <summary>
    ''' Hides whatever spinner _Espera_Pesquisa currently holds, then runs the optional callback.
    ''' </summary>
    Private Sub Ocultar_Espera_Circular_Pesquisa(Optional ByVal Callback As S9_Funcoes.Animacoes.Opacidade_CallBack = Nothing)
        S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Me._Espera_Pesquisa, 300, 0, True, Callback)
    End Sub

    Private Sub Exibir_Espera_Circular_Pesquisa()
        Me._Espera_Pesquisa = New Espera_Circular()

        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(Me._Espera_Pesquisa, Me.Tela_Raiz, Me.Tela_Em_Si, True, 300, 0, True)
    End Sub

    ''' <summary>
    ''' Loads an order by Ordem, or by order number when Utilizar_Sequencia is True. A not-found or
    ''' failed lookup leaves an empty line. Because this is an Async Sub, callers continue before
    ''' the load finishes.
    ''' </summary>
    Public Async Sub Editar(ByVal Valor_Localizar As Integer, Optional Utilizar_Sequencia As Boolean = False, Optional ByVal Selecionar_Primeira_Aba As Boolean = True)
        Dim Mensagem_Erro As Exception = Nothing

        Dim Tela_Checkout As Boolean = False

        Me._Editando = True

        Me._Espera_Pesquisa = New Espera_Circular()

        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(Me._Espera_Pesquisa, Me.Tela_Raiz, Me.Tela_Em_Si, True, 300, 0, True)

        Await Task.Run(Sub()
                           Dim _Localizou_OS As Boolean = False

                           Try
                               ' The lookup runs off the UI thread. _Localizou_OS records whether
                               ' a line was found, and Mensagem_Erro and Tela_Checkout are read
                               ' later on the dispatcher.
                               If Utilizar_Sequencia = True Then
                                   _Localizou_OS = Me.Controlador.Acha1_Numero(Valor_Localizar)
                               Else

                                   _Localizou_OS = Me.Controlador.Acha1(Valor_Localizar)
                               End If


                           Catch erro As Excecoes.Movimento.Movimento_Checkout_Funcionario_Repetido_Exception
                               _Localizou_OS = True

                               Me.Controlador.Controlador_Checkout.Libera_Movimento = False

                               Mensagem_Erro = erro
                           Catch ex As Excecoes.Movimento.Movimento_Checkout_Exception

                               _Localizou_OS = True

                               Tela_Checkout = True

                           Catch ex As Exception
                               Mensagem_Erro = ex
                           End Try

                           ' When the order is not found, or any other exception occurs, the line
                           ' is reset to empty, so an Ordem of 0 afterwards means not found.
                           If Not _Localizou_OS Then
                               Me.Controlador.Nova_Linha()
                           End If
                       End Sub)


        Dispatcher.BeginInvoke(Sub()
                                   Dim _Mensagem As String

                                   ' An error message wins over every other result; the tab
                                   ' refresh below is skipped in that case.
                                   If Mensagem_Erro IsNot Nothing Then
                                       S9_Funcoes.Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", Mensagem_Erro.Message, Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Padrão, Nothing, Me.UC_Geral.Cliente_Busca)

                                   ElseIf Me.Controlador.Linha.Ordem = 0 Then
                                       ' The {0} slot adds the number only for sequence lookups:
                                       ' 152 gives "A ordem de serviço 152 não foi encontrada.",
                                       ' otherwise the text reads "A ordem de serviço não foi
                                       ' encontrada.".
                                       _Mensagem = "A ordem de serviço{0}não foi encontrada."

                                       If Utilizar_Sequencia = True Then
                                           _Mensagem = String.Format(_Mensagem, " " & Valor_Localizar.ToString & " ")
                                       Else
                                           _Mensagem = String.Format(_Mensagem, " ")
                                       End If

                                       S9_Funcoes.Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", _Mensagem, Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Padrão, Nothing, Me.UC_Geral.Cliente_Busca)

                                   Else
                                       'validação do checkout

                                       If Tela_Checkout Then
                                           Me.Inicia_Rotina_Checkout_Movimento()
                                       End If

                                       ' Re-reads each tab's bound IsEnabled for the loaded order
                                       ' and copies it to the tab's user control. A saved order
                                       ' then saves through B_Gravar_2.
                                       Me.Aba_Problemas.GetBindingExpression(JaltaRioControls.JaltaRioSliderItem.IsEnabledProperty).UpdateTarget()
                                       Me.Aba_Problemas.UserControl.IsEnabled = Me.Aba_Problemas.IsEnabled
                                       Me.Aba_Servicos_Utilizar.GetBindingExpression(JaltaRioControls.JaltaRioSliderItem.IsEnabledProperty).UpdateTarget()
                                       Me.Aba_Servicos_Utilizar.UserControl.IsEnabled = Me.Aba_Servicos_Utilizar.IsEnabled

                                       JaltaRio_Funcoes.Visibilidade.SetVisibilidade_Atual(Me.B_Gravar, Visibility.Hidden)

                                       JaltaRio_Funcoes.Visibilidade.SetVisibilidade_Atual(Me.B_Gravar_2, Visibility.Visible)
                                   End If

                                   If Selecionar_Primeira_Aba Then
                                       Me.Slider_Menu.Seleciona_UserControl(Of ServiceOrderEntryControl)(Nothing, Nothing)
                                   End If

                                   Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))

                                   ' The services grid's ItemsSource binding is refreshed before
                                   ' the DirtyChecker restarts, so the loaded rows are not counted
                                   ' as edits.
                                   Me.UC_Servicos.DataGrid_Servicos_Utilizados.GetBindingExpression(ItemsControl.ItemsSourceProperty).UpdateTarget()

                                   Me._DChecker.Start()

                                   Me.Ocultar_Espera_Circular_Pesquisa()

                                   Me._Espera_Pesquisa = Nothing

                                   Me.Busca_Lateral.IsEnabled = True

                                   ' _Editando is cleared last, once the spinner is gone and the
                                   ' side list is enabled again.
                                   Me._Editando = False

                               End Sub)

    End Sub

    ''' <summary>
    ''' If the order's checkout employee is the current user, the order is reported as in use on
    ''' another computer, kept unreleased and cleared. Otherwise the employee queue opens, and
    ''' closing it clears the line.
    ''' </summary>
    Public Sub Inicia_Rotina_Checkout_Movimento()
        If Me.Controlador.Linha.Ordem_Funcionario_Checkout = S9_Ambiente.Ambiente.Usuario_Atual.Instancia.Ordem Then
            S9_Funcoes.Dialogo.Exibir(Me.Tela_Raiz,
                                Me.Tela_Em_Si,
                                "Atenção",
                                "Esta Ordem de Serviço está em uso em outro computador.",
                                Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Padrão)

            Me.Controlador.Controlador_Checkout.Libera_Movimento = False

            Me.Controlador.Nova_Linha()

        Else

            Dim Tela_Fila_Funcionarios As New Tela_Fila_De_Funcionarios(Me.Controlador)

            S9_Funcoes.Modulo_Animacoes.Exibir_Tela(Tela_Fila_Funcionarios, Me.Tela_Raiz, Me.Tela_Em_Si, True, 300, 0, True)

            AddHandler Tela_Fila_Funcionarios.Fechou_Tela, Sub()
                                                               Me.Controlador.Nova_Linha()
                                                           End Sub
        End If

    End Sub

#Region "Buscas de Cfop"

#Region "Tela de Configuração"


    ''' <summary>
    ''' Hides the configuration overlay, moves focus into Grid_Host and drops the field, which also
    ''' detaches its handlers.
    ''' </summary>
    Public Sub Remove_Tela_Configuracoes_Ordem_Servico()
        S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Me._Tela_Configuracao_Ordem_Servico, 300, 0, True, Sub()
                                                                                                        Me.Grid_Host.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
                                                                                                    End Sub)

        Me._Tela_Configuracao_Ordem_Servico = Nothing
    End Sub
#End Region

    ''' <summary>
    ''' Hides the search overlay the same way. Called after a selected order has been loaded.
    ''' </summary>
    Public Sub Remove_Tela_Busca_Ordem_Servico()
        S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Me._Tela_Busca_Ordem_Servico, 300, 0, True, Sub()
                                                                                                  Me.Grid_Host.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
                                                                                              End Sub)

        Me._Tela_Busca_Ordem_Servico = Nothing
    End Sub

#End Region

    ''' <summary>
    ''' Prepares an empty item line using the services default price table. The cast requires the
    ''' configuration to be a Classe_Saida_Tela_Ordem_Servico_Configuracoes, or it throws an
    ''' InvalidCastException.
    ''' </summary>
    Public Sub Inicializa_Linha_Item()
        Controlador.Controlador_Itens.Nova_Linha()
        Controlador.Controlador_Itens.Inicializa_Padroes_Linha(CType(Controlador.Controlador_Configuracao, Classe_Saida_Tela_Ordem_Servico_Configuracoes).TABELA_PRECO_PADRAO_SERVICO_OS)

        '' Informações padrões:

        Controlador.Controlador_Itens.Linha.Linha_Banco_Dados.Ordem_Prod_Serv = 0
        ' The defaults are overridden with no product, an empty code and name, 0 decimal places
        ' for quantity and 2 for price.
        Controlador.Controlador_Itens.Linha.Linha_Banco_Dados.Codigo = String.Empty
        Controlador.Controlador_Itens.Linha.Linha_Banco_Dados.Nome = String.Empty

        Controlador.Controlador_Itens.Linha.Linha_Banco_Dados.Qtde_Fracionada_Casas_Decimais = 0

        Controlador.Controlador_Itens.Linha.Linha_Banco_Dados.Preco_Fracionado_Casas_Decimais = 2
    End Sub

#Region "Rotinas de Log"

    ''' <summary>
    ''' Writes a movement-level log entry for the current branch, tagged with Tela_Enum, so orders
    ''' opened as services are logged under the services value.
    ''' </summary>
    Public Sub Grava_Log(Descricao As String, Tipo As S9_Utilitarios_Dados.Funcoes_Util_Dados.Tipo_Log)

        S9_Utilitarios_Dados.Funcoes_Util_Dados.Gravar_Log(S9_Utilitarios_Dados.Funcoes_Util_Dados.Modulo_Log.Gerencial_Entrada_Estoque_Interno_Saida, Tela_Enum, Tipo, S9_Utilitarios_Dados.Funcoes_Util_Dados.Nivel_Log.Movimentacao, Descricao, 0, 0, "", S9_Ambiente.Ambiente.Filial_Atual.Instancia.Ordem, 0, False)
    End Sub

#End Region

#End Region

End Class
