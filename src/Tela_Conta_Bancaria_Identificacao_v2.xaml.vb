' Matches unidentified bank entries to financial accounts in two steps: step 0 lists the entries
' and step 1 lists the accounts, and each list is filled through a search screen that slides over
' Tela_Raiz. The rows selected in both grids are copied into one shared controller, which is also
' the screen's DataContext, and those selections enable the proceed and save buttons. Saving runs
' the controller's Gravar on a worker thread behind a spinner, then clears the controller and
' searches the entries again. When the saved animation hides, the screen slides back to the
' entries step. A side panel of selected entries is toggled by storyboards, and F1, F2, F5, F11
' and Escape repeat the buttons.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Ambiente.Enumerador.Financeiro

Public Class BankAccountIdentificationScreen
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

    ' Mudei isso aqui para funcionar o botão F1 aqui enquanto não mexer organicamente
    Private _Tela_Enum As S9_Ambiente.Enumerador.Tela_Origem_Logs = S9_Ambiente.Enumerador.Tela_Origem_Logs.Lancamento_Bancario
    ''' <summary>
    ''' The F1 handler passes this value to open the help file. It is fixed at the bank-entry origin
    ''' and has no setter.
    ''' </summary>
    Public ReadOnly Property Tela_Enum() As S9_Ambiente.Enumerador.Tela_Origem_Logs
        Get
            Return _Tela_Enum
        End Get
    End Property

    ''' <summary>
    ''' Both search screens are created on the first B_Buscar_Click and reused after that. When
    ''' either finishes a search, or the account search is cancelled, focus returns to B_Buscar.
    ''' </summary>
    Private WithEvents _Tela_Busca_Lancamentos_Bancarios As Tela_Lancamento_Bancario_Busca_v2
    Private WithEvents _Tela_Busca_Contas As AccountsSearchScreen

    ''' <summary>
    ''' Set only after a successful save, and read and reset by B_Gravar_Gravado_Oculto. Hiding the
    ''' saved animation returns to the entries step only when this flag is set.
    ''' </summary>
    Private _Controle_Mudar_UserControl As Boolean = False
    ''' <summary>
    ''' B_Prosseguir_Click reads this; while it is False, proceeding also opens the account search.
    ''' </summary>
    Private _Nao_Exibir_Busca As Boolean = False
    Private _Espera_Circular As S9_Funcoes.Espera_Circular
    ''' <summary>
    ''' Whether the side panel is open. Mostra_Lanc_Nao_Ident flips it on each toggle.
    ''' </summary>
    Private _Menu_Aberto As Boolean = False

    Public ReadOnly Property UC_Conta_Bancaria_Identificacao_Lancamentos() As UC_Conta_Bancaria_Identificacao_Lancamentos_v2
        Get
            Return Me.Aba_Lancamentos.UserControl
        End Get
    End Property

    Public ReadOnly Property UC_Conta_Bancaria_Identificacao_Identificar() As UC_Conta_Bancaria_Identificacao_Identificar_v2
        Get
            Return Me.Aba_Identificar.UserControl
        End Get
    End Property

    Private WithEvents _Controlador As S9_Classes.Classe_Financeiro_Conta_Bancaria_Identificacao_V2
    ''' <summary>
    ''' The constructor reads this to set the DataContext, so the controller exists from
    ''' construction on. It is bound to the Lancamento_Bancario origin.
    ''' </summary>
    Public ReadOnly Property Controlador() As S9_Classes.Classe_Financeiro_Conta_Bancaria_Identificacao_V2
        Get
            If Me._Controlador Is Nothing Then
                Me._Controlador = New S9_Classes.Classe_Financeiro_Conta_Bancaria_Identificacao_V2(S9_Ambiente.Enumerador.Financeiro.Tela_De_Origem.Lancamento_Bancario)
            End If
            Return Me._Controlador
        End Get
    End Property

    Private WithEvents _UC_Lanc_Nao_Ident As UC_Conta_Bancaria_Identificacao_Lancamentos_Selecionados_v2
    Public ReadOnly Property UC_Lanc_Nao_Ident() As UC_Conta_Bancaria_Identificacao_Lancamentos_Selecionados_v2
        Get
            ' The first access creates the control and makes it the only child of
            ' Grid_Lanc_Nao_Ident; later reads return that same instance.
            If _UC_Lanc_Nao_Ident Is Nothing Then
                _UC_Lanc_Nao_Ident = New UC_Conta_Bancaria_Identificacao_Lancamentos_Selecionados_v2

                Grid_Lanc_Nao_Ident.Children.Clear()
                Grid_Lanc_Nao_Ident.Children.Add(_UC_Lanc_Nao_Ident)
            End If

            Return _UC_Lanc_Nao_Ident
        End Get
    End Property

    Public Sub New()
        Call InitializeComponent()
        Me.DataContext = Controlador
    End Sub

    ''' <summary>
    ''' Without arguments this toggles the panel. With Somente_Esconder it can only hide: if the
    ''' panel is closed it returns, and if it is open it plays the hide storyboard.
    ''' </summary>
    Private Sub Mostra_Lanc_Nao_Ident(Optional Somente_Esconder As Boolean = False)
        If Me._Menu_Aberto = False And Somente_Esconder Then
            Exit Sub
        End If

        Dim SB As New Animation.Storyboard

        If Me._Menu_Aberto = False Then
            SB = DirectCast(Me.FindResource("Mostra_Grid_Lanc_Nao_Ident"), Animation.Storyboard)
            Me.UC_Lanc_Nao_Ident.IsEnabled = True
            Me._Menu_Aberto = True
            ' Tag always holds the opposite of _Menu_Aberto: False while the panel is open, True
            ' while it is closed.
            Me.Botao_Lanc_Nao_Ident.Tag = False
        Else
            SB = DirectCast(Me.FindResource("Esconde_Grid_Lanc_Nao_Ident"), Animation.Storyboard)
            Me.UC_Lanc_Nao_Ident.IsEnabled = False
            Me._Menu_Aberto = False
            Me.Botao_Lanc_Nao_Ident.Tag = True
        End If

        SB.Begin()
    End Sub

    ''' <summary>
    ''' One handler serves three events, so every search close puts focus back on B_Buscar.
    ''' </summary>
    Private Sub Tela_Busca_Concluiu_Pesquisa() Handles _Tela_Busca_Lancamentos_Bancarios.Concluiu_Pesquisa, _Tela_Busca_Contas.Cancelou_Pesquisa, _Tela_Busca_Contas.Concluiu_Pesquisa
        Me.B_Buscar.Focus()
    End Sub

    ''' <summary>
    ''' The search that opens depends on which tab is selected, so one button and F11 serve both
    ''' steps.
    ''' </summary>
    Private Sub B_Buscar_Click() Handles B_Buscar.Click
        If Me.Aba_Lancamentos.IsSelected Then
            If Me._Tela_Busca_Lancamentos_Bancarios Is Nothing Then
                ' The entry search runs on the controller's sub-controller for unidentified
                ' entries, so its results feed the entries grid.
                Me._Tela_Busca_Lancamentos_Bancarios = New Tela_Lancamento_Bancario_Busca_v2(Controlador.Controlador_Lancamentos_Nao_Identificados)
            End If

                S9_Funcoes.Modulo_Animacoes.Exibir_Tela(Me._Tela_Busca_Lancamentos_Bancarios, Me.Tela_Raiz, Me.Tela_Em_Si, True, 300, 0, True, Sub() Me._Tela_Busca_Lancamentos_Bancarios.Conta_Busca.Focus(), Nothing, True, Nothing)

        ElseIf Me.Aba_Identificar.IsSelected Then
            If Me._Tela_Busca_Contas Is Nothing Then
                ' On later opens the existing screen is kept and its filter reset to initial
                ' values. The restrictions below are then applied again on every open.
                Me._Tela_Busca_Contas = New AccountsSearchScreen(Controlador.Controlador_Financeiro_Contas, Nothing, True, Me.Tela_Raiz, Me.Tela_Em_Si, 0)
            Else
                Me._Tela_Busca_Contas.Controlador.Pesquisa_Filtro.Limpar_Valores_E_Setar_Valores_Iniciais()
            End If

            ' All of these statuses are turned off and open status is forced on, so the account
            ' search only offers open accounts.
            Me._Tela_Busca_Contas.Permite_Cancelado = False
            Me._Tela_Busca_Contas.Permite_Custodiado = False
            Me._Tela_Busca_Contas.Permite_Depositado = False
            Me._Tela_Busca_Contas.Permite_Descontado = False
            Me._Tela_Busca_Contas.Permite_Descontado_Baixado = False
            Me._Tela_Busca_Contas.Permite_Devolvido = False
            Me._Tela_Busca_Contas.Permite_Repassado = False
            Me._Tela_Busca_Contas.Permite_Somente_Renegociados = False
            Me._Tela_Busca_Contas.Permite_Quitado = False
            Me._Tela_Busca_Contas.Permite_Alterar_Situacoes = False

            Me._Tela_Busca_Contas.Controlador.Pesquisa_Filtro.Situacao_Em_Aberto = True

            ' Removendo campos para não atrapalhar
            With Me._Tela_Busca_Contas.Controlador.Pesquisa_Filtro.Controlador_Financeiro_Contas_Filtros_Configuracoes
                ' Remove_Campos_Filtro applies this list, so the fields must be added before that
                ' call.
                .Campos_Remover.Add(Itens_Filtro_Pesquisa.DATA_CANCELAMENTO)
                .Campos_Remover.Add(Itens_Filtro_Pesquisa.DATA_CONCILIACAO)
                .Campos_Remover.Add(Itens_Filtro_Pesquisa.DATA_RENEGOCIACAO)
                .Campos_Remover.Add(Itens_Filtro_Pesquisa.DATA_SITUACAO)
                .Campos_Remover.Add(Itens_Filtro_Pesquisa.DATA_SITUACAO_CLIENTE)
                .Campos_Remover.Add(Itens_Filtro_Pesquisa.CLIENTE_SITUACAO)
                .Campos_Remover.Add(Itens_Filtro_Pesquisa.CODIGO_SINTEGRA)
                .Campos_Remover.Add(Itens_Filtro_Pesquisa.DATA_QUITACAO)
                .Campos_Remover.Add(Itens_Filtro_Pesquisa.DATA_DEVOLUCAO)
            End With

            Me._Tela_Busca_Contas.Remove_Campos_Filtro()

            Me._Tela_Busca_Contas.Permite_Forma_Grupo_Cartoes = False

            ' The liquidated account type is added to the exclusions first, then the list of
            ' account types is rebuilt from them.
            Me._Tela_Busca_Contas.Controlador.Pesquisa_Filtro.Controlador_Financeiro_Contas_Filtros_Configuracoes.Tipos_Remover.Add(Tipos_De_Conta_Grupo.CONTA_LIQUIDADA)
            Me._Tela_Busca_Contas.Controlador.Pesquisa_Filtro.Controlador_Financeiro_Contas_Filtros_Configuracoes.Atualiza_Tipos_De_Conta()


                S9_Funcoes.Modulo_Animacoes.Exibir_Tela(Me._Tela_Busca_Contas, Me.Tela_Raiz, Me.Tela_Em_Si, True, 300, 0, True, Sub() Me._Tela_Busca_Contas.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next)), Nothing, True, Nothing)

        End If
    End Sub

    ''' <summary>
    ''' Example: with 0 rows selected, the identify tab and the proceed button are disabled and the
    ''' controller gets an empty list. With 3 rows selected, all three are copied into the
    ''' controller.
    ''' </summary>
    Private Sub DataGrid_Lancamentos_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        Dim Tem_Itens As Boolean = Me.UC_Conta_Bancaria_Identificacao_Lancamentos.DataGrid_Lancamentos.SelectedItems.Count > 0
        Me.Aba_Identificar.IsEnabled = Tem_Itens
        Me.B_Prosseguir.IsEnabled = Tem_Itens
        Controlador.Lista_Lancamentos_Nao_Identificados_Selecionados = JaltaRio_Funcoes.Observable.ToObservableCollection(Of S9_Classe_Dados.View_Financeiro_Contas_Bancarias_Lancamentos)(Me.UC_Conta_Bancaria_Identificacao_Lancamentos.DataGrid_Lancamentos.SelectedItems)
    End Sub

    Private Sub DataGrid_Contas_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        ' Saving needs at least one entry and one account selected. With 2 entries and 0 accounts,
        ' the save button stays disabled.
        Me.B_Gravar.IsEnabled = Me.UC_Conta_Bancaria_Identificacao_Lancamentos.DataGrid_Lancamentos.SelectedItems.Count > 0 And Me.UC_Conta_Bancaria_Identificacao_Identificar.DataGrid_Contas.SelectedItems.Count > 0
        Controlador.Lista_Financeiro_Contas_Selecionados = JaltaRio_Funcoes.Observable.ToObservableCollection(Of S9_Classe_Dados.IFinanceiro_Contas)(Me.UC_Conta_Bancaria_Identificacao_Identificar.DataGrid_Contas.SelectedItems)
    End Sub


    ''' <summary>
    ''' Runs when the button's saved indicator hides. Only a save that has just succeeded has set
    ''' the flag, which is cleared here after the screen slides back.
    ''' </summary>
    Private Sub B_Gravar_Gravado_Oculto(sender As Object, e As RoutedEventArgs) Handles B_Gravar.Gravado_Oculto
        If _Controle_Mudar_UserControl Then
            Me.Slider_Menu.Seleciona_UserControl(Of UC_Conta_Bancaria_Identificacao_Lancamentos_v2)(Me.UC_Conta_Bancaria_Identificacao_Lancamentos, Nothing)
            _Controle_Mudar_UserControl = False
        End If
    End Sub

    ''' <summary>
    ''' Identifies the entries chosen with the accounts chosen (Controlador.Gravar); once written the screen starts
    ''' over on the entries step, with the entries still unidentified listed again.
    ''' </summary>
    Private Async Sub Gravar()
        _Espera_Circular = New S9_Funcoes.Espera_Circular
        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(_Espera_Circular, Me.Tela_Raiz, Me.Tela_Em_Si, True, 50)
        Try
            ' The controller's Gravar runs off the UI thread, and any exception it throws comes
            ' back at this Await.
            Await System.Threading.Tasks.Task.Run(AddressOf Controlador.Gravar)
        Catch ex As Exception
            ' The message dialog is shown only after the spinner has hidden. Exit Sub leaves the
            ' selections and the current step unchanged.
            S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(_Espera_Circular, 50, 0, True, Sub() S9_Funcoes.Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", ex.Message))
            Exit Sub
        End Try
        S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(_Espera_Circular, 50)
        Me.Controlador.Limpar()
        Me.Controlador.Controlador_Lancamentos_Nao_Identificados.Pesquisar()
        ' Picked up by B_Gravar_Gravado_Oculto once the saved indicator below is hidden.
        _Controle_Mudar_UserControl = True
        Me.B_Gravar.Mostrar_Gravado()
    End Sub

    Private Sub B_Gravar_Valida_Gravacao(sender As Object, e As JaltaRioControls.Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao
        ' The button's own animations are cancelled and Gravar is started. Because Gravar is an
        ' Async Sub, this handler returns before the write ends, and Gravar calls Mostrar_Gravado
        ' itself after a successful write.
        e.Cancelar_Animacoes = True
        Gravar()
    End Sub

    Private Sub Tela_Conta_Bancaria_Identificacao_Loaded() Handles Me.Loaded
        ' A Static local keeps its value per instance, so the wiring below runs only on the first
        ' Loaded. WPF can raise Loaded again when the element is re-added to the tree, and without
        ' this guard each load would add the grid handlers again.
        Static _loadedOnce As Boolean = False
        If _loadedOnce Then
            Exit Sub
        Else
            _loadedOnce = True
        End If

        Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))

        ' The grids live inside the tab UserControls, so their handlers are attached in code here
        ' rather than with Handles.
        AddHandler Me.UC_Conta_Bancaria_Identificacao_Lancamentos.DataGrid_Lancamentos.SelectionChanged, AddressOf DataGrid_Lancamentos_SelectionChanged
        AddHandler Me.UC_Conta_Bancaria_Identificacao_Identificar.DataGrid_Contas.SelectionChanged, AddressOf DataGrid_Contas_SelectionChanged
        Me.B_Buscar_Click()
    End Sub

    Private Sub B_Prosseguir_Click() Handles B_Prosseguir.Click
        ' The controller's selected entries are refreshed from the grid before moving to index 1.
        Me.Controlador.Lista_Lancamentos_Nao_Identificados_Selecionados = JaltaRio_Funcoes.Observable.ToObservableCollection(Of S9_Classe_Dados.View_Financeiro_Contas_Bancarias_Lancamentos)(Me.UC_Conta_Bancaria_Identificacao_Lancamentos.DataGrid_Lancamentos.SelectedItems)
        Me.Slider_Menu.SelectedIndex = 1

        ' B_Buscar_Click opens the search for the tab that is now selected.
        If Not Me._Nao_Exibir_Busca Then
            Me.B_Buscar_Click()
            Me._Nao_Exibir_Busca = False
        End If
    End Sub

Private Sub Tela_Conta_Bancaria_Identificacao_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Every key is marked handled first; Case Else sets it back to False so unlisted keys keep
        ' routing.
        e.Handled = True

        Select Case e.Key
            Case Key.F1
                S9_Utilitarios_Dados.Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)

            Case Key.F2
                ' F2 moves forward one step: on step 0 it proceeds, and on step 1 it asks the save
                ' button itself to save. Each action happens only while its button is enabled.
                If Me.B_Prosseguir.IsEnabled OrElse Me.B_Gravar.IsEnabled Then
                    If Me.Slider_Menu.SelectedIndex = 0 AndAlso Me.B_Prosseguir.IsEnabled Then
                        Me.B_Prosseguir_Click()
                    ElseIf Me.Slider_Menu.SelectedIndex = 1 AndAlso Me.B_Gravar.IsEnabled Then
                        Me.B_Gravar.Gravar(False)
                    End If
                End If

            Case Key.F5
                If Me.B_Reiniciar.IsEnabled Then Me.B_Reiniciar_Click()

            Case Key.F11
                If Me.B_Buscar.IsEnabled Then Me.B_Buscar_Click()

            Case Key.Escape
                ' Escape closes the screen only while the screen control buttons are enabled.
                If Me.Botoes_Controle_Tela.IsEnabled Then Me.Botoes_Controle_Tela.Fechar()

            Case Else
                e.Handled = False
        End Select
    End Sub

    Private Sub B_Exportar_Click(sender As Object, e As RoutedEventArgs) Handles B_Exportar.Click
        S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", S9_Ambiente.Ambiente.Sistema.Mensagem_Padrao_Nao_Implementado_Piloto, Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Grande, Nothing, Me.B_Gravar, Nothing, "", TextAlignment.Center, False, True, False)
    End Sub

    Private Sub B_Imprimir_Click(sender As Object, e As RoutedEventArgs) Handles B_Imprimir.Click
        S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", S9_Ambiente.Ambiente.Sistema.Mensagem_Padrao_Nao_Implementado_Piloto, Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Grande, Nothing, Me.B_Gravar, Nothing, "", TextAlignment.Center, False, True, False)
    End Sub

    ''' <summary>
    ''' Restart clears every selection in the controller, returns to step 0 and reopens the search.
    ''' </summary>
    Private Sub B_Reiniciar_Click() Handles B_Reiniciar.Click
        Me.Controlador.Limpar()
        Me._Nao_Exibir_Busca = False
        Me.Slider_Menu.SelectedIndex = 0
        Me.B_Buscar_Click()
    End Sub

    Private Sub B_Voltar_Click() Handles B_Voltar.Click
        ' Going back keeps the entry selection, clears only the chosen accounts, and opens no
        ' search.
        Me.Controlador.Limpar_Contas_Selecionadas()
        Me._Nao_Exibir_Busca = False
        Me.Slider_Menu.SelectedIndex = 0
    End Sub

    Private Sub Botao_Lanc_Nao_Ident_Click(sender As Object, e As RoutedEventArgs) Handles Botao_Lanc_Nao_Ident.Click
        ' Toggles the side panel on each click.
        Mostra_Lanc_Nao_Ident()
    End Sub
End Class
