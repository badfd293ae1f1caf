' A WPF screen for maintaining collection steps: the user selects rows of
' View_Financeiro_Cobranca_Passos in an Xceed grid, then advances, suspends, restarts or assigns a
' responsible employee to them, or opens their origin or customer details. A lazily created
' Classe_Cobranca_Manutencao is the DataContext and holds the selected step, its details and the
' account searches. Step forms and overlays are user controls shown over Tela_Raiz through
' Modulo_Animacoes, with Tela_Em_Si as the area behind them. They are hidden according to the
' selected step's type. Background work runs through Task.Run, usually followed by a refresh
' through ManutencaoFinanceiro.PesquisarContasCobrancaAsync, and any exception message is shown in
' a Dialogo.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports JaltaRio_Funcoes
Imports JaltaRioControls
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes
Imports Xceed.Wpf.DataGrid

Public Class Tela_Cobranca_Manutencao

    Public Sub New()
        InitializeComponent()
        ' Reading Controlador here creates the controller, so every XAML binding resolves against
        ' that one instance for the life of the screen.
        Me.DataContext = Me.Controlador
    End Sub

#Region "Variáveis"
    Private _Tipo As String
    ''' <summary>
    ''' A single spinner instance is reused by every search; Insere_Espera_Circular_Pesquisa shows
    ''' it and Oculta_Espera_Circular_Pesquisa hides it, so each show needs a matching hide.
    ''' </summary>
    Private _Espera_Circular_Pesquisa As New Espera_Circular
    Private _Alterando_Selecao As Boolean
    ''' <summary>
    ''' Each step form lives in the field for its step type; Oculta_Tela_Avancar_Passo_Cobranca
    ''' chooses the field to hide from the selected step's type, so a form must be stored in the
    ''' field that matches that type.
    ''' </summary>
    Private WithEvents _UC_Ligacao_Visita As UC_Passo_Ligacao_Visita
    Private WithEvents _UC_Protesto As UC_Passo_Protesto
    Private WithEvents _UC_Email As UC_Passo_Email
    Private WithEvents _UC_Carta As UC_Passo_Carta
    ''' <summary>
    ''' These three overlays are hidden and set back to Nothing when the step form closes; the
    ''' Nothing checks there skip any of them that was never shown.
    ''' </summary>
    Private WithEvents _UC_Prorrogar_Passo As UC_Passo_Prorrogar_Passo
    Private WithEvents _UC_Pular_Passo As UC_Passo_Pular_Passo
    Private WithEvents _UC_Calcular_Atualizado As UC_Calcular_Valor_Atualizado_Data
    Private _B_Informacao_Cliente_Retorno As Boolean = False
#End Region

#Region "Controle do Passo na tela principal"

#Region "Propriedades"

    Private WithEvents _Controlador As Classe_Cobranca_Manutencao


    ''' <summary>
    ''' The controller is built on first read, which happens in the constructor, and the same
    ''' instance is returned afterwards.
    ''' </summary>
    Public ReadOnly Property Controlador() As Classe_Cobranca_Manutencao
        Get
            If _Controlador Is Nothing Then _Controlador = New Classe_Cobranca_Manutencao
            Return _Controlador
        End Get
    End Property

#Region "Passos"


    ''' <summary>
    ''' Returns a deferred LINQ query over the grid's SelectedItems, so each enumeration reads the
    ''' selection as it is at that moment; callers that await should call ToList first, as the
    ''' suspension does. When SelectedItems is Nothing, an empty list is returned.
    ''' </summary>
    Public ReadOnly Property Contas_Selecionadas() As IEnumerable(Of View_Financeiro_Cobranca_Passos)
        Get
            If Me.DataGrid_Cobranca_Cliente.SelectedItems Is Nothing Then Return New List(Of View_Financeiro_Cobranca_Passos)
            Return From c As View_Financeiro_Cobranca_Passos In Me.DataGrid_Cobranca_Cliente.SelectedItems
        End Get
    End Property

#End Region

#End Region

    ''' <summary>
    ''' The parent receives focus after this screen hides through Buscar_Tela_Pai, so it must be set
    ''' before B_Buscar or F11 is used.
    ''' </summary>
    Public Property Tela_Pai As BuscaCobrancaAgrupada
    Public Property Ocultar_Tela_Busca As Boolean = False

    ''' <summary>
    ''' True while the other-accounts panel is shown; Mostra_Aba_Demais_Contas flips it together
    ''' with the storyboard it runs.
    ''' </summary>
    Public Menu_Aberto As Boolean
    Private _Pesquisando As Boolean = True

    Public Event Email_Enviado(ByVal Erro As Exception)
#End Region

#Region "Rotinas"

    ''' <summary>
    ''' Toggles the other-accounts panel: a closed panel runs Mostra_Demais_Contas, an open one runs
    ''' Esconde_Demais_Contas. When Somente_Esconder is True and the panel is open, it returns
    ''' without running either storyboard.
    ''' </summary>
    Private Sub Mostra_Aba_Demais_Contas(Optional ByVal Somente_Esconder As Boolean = False)
        If Me.Menu_Aberto And Somente_Esconder Then Exit Sub
        Dim _Animacao_Menu As New Storyboard
        If Me.Menu_Aberto = False Then
            Me.Menu_Aberto = True
            _Animacao_Menu = Me.FindResource("Mostra_Demais_Contas")
            ' The button's Tag holds False while the panel is shown and True while it is hidden.
            Me.B_Demais_Contas.Tag = False
        Else
            _Animacao_Menu = Me.FindResource("Esconde_Demais_Contas")
            Me.Menu_Aberto = False
            Me.B_Demais_Contas.Tag = True
        End If
        _Animacao_Menu.Begin()
    End Sub

    ''' <summary>
    ''' Shows the shared spinner over Tela_Raiz, with Tela_Em_Si as the area behind it.
    ''' </summary>
    Public Sub Insere_Espera_Circular_Pesquisa()
        Modulo_Animacoes.Exibir_Tela(_Espera_Circular_Pesquisa, Me.Tela_Raiz,
                                     Me.Tela_Em_Si)
    End Sub

    ''' <summary>
    ''' The optional callback is passed on to Ocultar_Tela, for work that has to follow the hide.
    ''' </summary>
    Public Sub Oculta_Espera_Circular_Pesquisa(Optional ByVal Callback As Animacoes.Opacidade_CallBack = Nothing)
        Modulo_Animacoes.Ocultar_Tela(_Espera_Circular_Pesquisa, Callback:=Callback)
    End Sub

#Region "Histórico do Cliente"

#End Region

#Region "Passos"

    ''' <summary>
    ''' The selected step's details are loaded first, so the step form built next, and
    ''' Detalhe_Passo_Imprimir_Carta, see current data. For example, a Visita step opens the same
    ''' UC_Passo_Ligacao_Visita as a telephone call.
    ''' </summary>
    Private Sub Chama_Tela_Avancar_Passo_Cobranca()
        Me.Controlador.Atribui_Detalhes_Passo_Selecionado()
        Select Case Me.Controlador.Passo_Selecionado.Tipo_Passo_Cobranca.Ler_Item(Of Passos_Cobranca)

            Case Passos_Cobranca.Ligacao_Telefonica, Passos_Cobranca.Visita
                _UC_Ligacao_Visita = New UC_Passo_Ligacao_Visita(Me)
                Modulo_Animacoes.Exibir_Tela(_UC_Ligacao_Visita, Me.Tela_Raiz,
                                             Me.Tela_Em_Si)
            ' The notice letter and the statement share UC_Passo_Carta; the statement passes True
            ' to it, and each case sets the letter type on the controller after the form is shown.
            Case Passos_Cobranca.Impressao_Carta_Aviso
                _UC_Carta = New UC_Passo_Carta(Me)
                Modulo_Animacoes.Exibir_Tela(_UC_Carta, Me.Tela_Raiz,
                                               Me.Tela_Em_Si)
                Me.Controlador.Detalhe_Passo_Imprimir_Carta.Tipo_Carta = Classe_Cobranca_Manutencao_Passo_Carta.Tipo_Carta_Cobranca.Carta_Aviso
            Case Passos_Cobranca.Impressao_Extrato
                _UC_Carta = New UC_Passo_Carta(Me, True)
                Modulo_Animacoes.Exibir_Tela(_UC_Carta, Me.Tela_Raiz,
                                             Me.Tela_Em_Si)
                Me.Controlador.Detalhe_Passo_Imprimir_Carta.Tipo_Carta = Classe_Cobranca_Manutencao_Passo_Carta.Tipo_Carta_Cobranca.Carta_Extrato
            Case Passos_Cobranca.Email
                _UC_Email = New UC_Passo_Email(Me)
                Modulo_Animacoes.Exibir_Tela(_UC_Email, Me.Tela_Raiz,
                                             Me.Tela_Em_Si)
            Case Passos_Cobranca.Protesto
                _UC_Protesto = New UC_Passo_Protesto(Me)
                Modulo_Animacoes.Exibir_Tela(_UC_Protesto, Me.Tela_Raiz,
                                             Me.Tela_Em_Si)
            Case Else
                ' A step type with no form stops the advance with this exception, and nothing is
                ' shown.
                Throw New Exception("Tipo de Passo inexistente!")
        End Select
    End Sub

    ''' <summary>
    ''' Hides the form that matches the current step type, then moves focus back to B_Buscar once
    ''' the hide finishes. It then hides and releases any extend, skip or updated-value overlay that
    ''' is still open.
    ''' </summary>
    Private Sub Oculta_Tela_Avancar_Passo_Cobranca()
        Select Case Me.Controlador.Passo_Selecionado.Tipo_Passo_Cobranca.Ler_Item(Of Passos_Cobranca)
            Case Passos_Cobranca.Ligacao_Telefonica, Passos_Cobranca.Visita
                Modulo_Animacoes.Ocultar_Tela(_UC_Ligacao_Visita, Callback:=Sub() Me.B_Buscar.Focus())
            Case Passos_Cobranca.Impressao_Extrato, Passos_Cobranca.Impressao_Carta_Aviso
                Modulo_Animacoes.Ocultar_Tela(_UC_Carta, Callback:=Sub() Me.B_Buscar.Focus())
            Case Passos_Cobranca.Email
                Modulo_Animacoes.Ocultar_Tela(_UC_Email, Callback:=Sub() Me.B_Buscar.Focus())
            Case Passos_Cobranca.Protesto
                Modulo_Animacoes.Ocultar_Tela(_UC_Protesto, Callback:=Sub() Me.B_Buscar.Focus())
            Case Else
                Throw New Exception("Tipo de Passo inexistente!")
        End Select
        If _UC_Prorrogar_Passo IsNot Nothing Then
            Modulo_Animacoes.Ocultar_Tela(_UC_Prorrogar_Passo)
            _UC_Prorrogar_Passo = Nothing
        End If
        If _UC_Pular_Passo IsNot Nothing Then
            Modulo_Animacoes.Ocultar_Tela(_UC_Pular_Passo)
            _UC_Pular_Passo = Nothing
        End If
        If _UC_Calcular_Atualizado IsNot Nothing Then
            Modulo_Animacoes.Ocultar_Tela(_UC_Calcular_Atualizado)
            _UC_Calcular_Atualizado = Nothing
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Asks for confirmation before suspending the collection of the selected rows.
    ''' Container_Desabilitar is passed to the dialog with Tela_Raiz, and "Não" is the default
    ''' button.
    ''' </summary>
    Public Sub Insere_Dialogo_Suspender_Cobranca(Container_Desabilitar As Grid, Callback_Confirmacao As Action, Callback_Negacao As Action)
        Dim _Dialogo As New Dialogo(Me.Tela_Raiz, Container_Desabilitar, "Atenção",
                                    "Esta operação não poderá ser desfeita. Deseja suspender esta cobrança?",
                                    New String() {"Sim", "Não"}, New String() {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não")
        AddHandler _Dialogo.Dialogo_Concluido, Async Sub(d, args)
                                                   Select Case args.Botao_Clicado
                                                       Case "Sim"
                                                           ' The collection of the accounts chosen ends; the caller refreshes and closes its step.
                                                           Try
                                                               ' The selection is copied with ToList before the
                                                               ' await, so later changes in the grid do not alter
                                                               ' the accounts being suspended. On failure the
                                                               ' confirmation callback is not called and the
                                                               ' message is shown instead.
                                                               Await Me.Controlador.Suspender_Cobranca(Me.Contas_Selecionadas.ToList())
                                                               Callback_Confirmacao()
                                                           Catch ex As Exception
                                                               Dialogo.Exibir(Me.Tela_Raiz, Container_Desabilitar, "Atenção", ex.Message, Tamanho:=Tamanhos_Dialogo_Modal.Medio)
                                                           End Try
                                                       Case "Não"
                                                           ' On refusal the caller's callback runs first, then
                                                           ' focus goes back to the element the dialog came
                                                           ' from.
                                                           Callback_Negacao()
                                                           d.BOrigem.Focus()
                                                   End Select
                                               End Sub
    End Sub

#End Region

#Region "Eventos"

    ''' <summary>
    ''' Opens the origin of the account clicked by its Tela_Origem, as the pending collections search does. The button
    ''' lives in a cell template: the enclosing DataRow's DataContext is the account row.
    ''' </summary>
    Public Sub Origem_Click(Sender As Object, e As RoutedEventArgs)
        Dim _Info As View_Financeiro_Cobranca_Passos = Arvore_Visual.Localiza_Visual_Parent(Of Xceed.Wpf.DataGrid.DataRow)(e.OriginalSource).DataContext
        Dim Tela_N As Integer = _Info.Tela_Origem
        Dim _Tela As UIElement = Nothing
        ' The row's Tela_Origem code is compared with the Ler_Codigo of each origin; for example,
        ' a Caixa code opens Tela_Link_Caixa for the row's Ordem_Conta. A code not listed leaves
        ' _Tela as Nothing, and the click does nothing.
        Select Case Tela_N
            Case Ler_Codigo(Tela_De_Origem.Contas_A_Receber), Ler_Codigo(Tela_De_Origem.Contas_A_Pagar), Ler_Codigo(Tela_De_Origem.Novo_Pedido), Ler_Codigo(Tela_De_Origem.Atualizar_Pedido), Ler_Codigo(Tela_De_Origem.Serie_Contas_A_Pagar), Ler_Codigo(Tela_De_Origem.Serie_Contas_A_Receber)
                _Tela = New Tela_Link_Financeiro_Contas(_Info.Ordem_Conta, True, False, False, False)
            Case Ler_Codigo(Tela_De_Origem.Caixa)
                _Tela = New Tela_Link_Caixa(_Info.Ordem_Conta, False)
            Case Ler_Codigo(Tela_De_Origem.Extrato_Conta)
                _Tela = New Tela_Link_Movimento(_Info.Ordem_Conta, True, True)
            Case Ler_Codigo(Tela_De_Origem.Pre_Pedido), Ler_Codigo(Tela_De_Origem.Adiantamento)
                _Tela = New Tela_Link_Credito_Cliente(_Info.Ordem_Conta, True, True)
            Case Ler_Codigo(Tela_De_Origem.Transferencia_Entre_Filiais), Ler_Codigo(Tela_De_Origem.Contas_A_Receber_De_Contrato)
                _Tela = New Tela_Link_Conta_Caderno(_Info.Ordem_Conta, True)
        End Select
        If _Tela IsNot Nothing Then Modulo_Animacoes.Exibir_Tela(_Tela, Me.Tela_Raiz, Me.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
    End Sub


    ''' <summary>
    ''' Finds the grid row that holds the clicked element and opens the details of that row's
    ''' Ordem_Cli_For, with the clicked element passed as sender.
    ''' </summary>
    Private Sub Cliente_Clicado(sender As Object, e As RoutedEventArgs)

        Dim _Linha_Clicada = Arvore_Visual.Localiza_Visual_Parent(Of Xceed.Wpf.DataGrid.DataRow)(e.OriginalSource)

        Dim _Info As View_Financeiro_Cobranca_Passos = _Linha_Clicada.DataContext

        Dim _Info_Tela_Cliente As New Tela_Informacoes(_Info.Ordem_Cli_For, sender, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Financeiro)

        Modulo_Animacoes.Exibir_Tela(_Info_Tela_Cliente, Me.Tela_Raiz,
                                     Me.Tela_Em_Si, True, 200)
    End Sub

    Private Sub B_Atribuir_Cobranca_Click(sender As Object, e As RoutedEventArgs) Handles B_Atribuir_Cobranca.Click

        Dim _Selecionadas_Entity As IEnumerable(Of View_Financeiro_Cobranca_Passos) = Nothing

        ' At least one selected row is needed; otherwise a dialog explains this, with focus on
        ' B_Atribuir_Cobranca, and no search opens.
        If Me.DataGrid_Cobranca_Cliente.SelectedItems.Count = 0 Then
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção",
                           "Selecione ao menos uma conta para atribuir o responsável.",
                           Tamanho:=Tamanhos_Dialogo_Modal.Pequeno,
                           Botao_Focado:=Me.B_Atribuir_Cobranca)
            Exit Sub
        Else
            ' This query is not materialised here, so the assignment loop reads SelectedItems when
            ' the employee search ends, not when the button was clicked.
            _Selecionadas_Entity = From c As View_Financeiro_Cobranca_Passos In Me.DataGrid_Cobranca_Cliente.SelectedItems
        End If

        Dim _Busca As New Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)("Funcionários - Busca",
                                                                                                                                 New String() {"Busca_Simples_Funcionarios", "Busca_Media_Funcionarios", "Busca_Completa_Funcionarios"},
                                                                                                                                 "Estilo_Expander_Busca_Financeiro", "Estilo_Borda_Externa_Financeiro", "Nome", New Tela_Funcionarios_Busca_Filtro)
        ' Employee photos are searched only while the complete result template is active.
        AddHandler _Busca.Alterou_Template, Sub(send, Nome_Template)
                                                _Busca.Controlador.Pesquisar_Fotos = Nome_Template = "Busca_Completa_Funcionarios"
                                            End Sub

        AddHandler _Busca.Terminou_Pesquisa, Async Sub(Cancelado, Entidade_Selecionada)
                                                 If Cancelado Then Exit Sub
                                                 ' Assignments run one at a time, each awaited before
                                                 ' the next. The list is refreshed once, after all of
                                                 ' them. A failure is shown in a dialog.
                                                 Try
                                                     For Each _Passos As View_Financeiro_Cobranca_Passos In _Selecionadas_Entity
                                                         ' Each call links one step's ID to the chosen
                                                         ' employee's ID on a background thread.
                                                         Await Task.Run(Function() ManutencaoFinanceiro.AtribuirResponsavelPassoCobrancaAsync(New ManutencaoFinanceiroParametros With {.Passo_Cobranca_Entity = _Passos.ID, .Funcionario_Entity = Entidade_Selecionada.ID}))
                                                     Next
                                                     ' A single refresh through the controller follows
                                                     ' the last assignment, so the grid shows the new
                                                     ' responsible employee.
                                                     Await Task.Run(Function() ManutencaoFinanceiro.PesquisarContasCobrancaAsync(Me.Controlador))
                                                 Catch ex As Exception
                                                     Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", ex.Message,
                                                                    Tamanho:=Tamanhos_Dialogo_Modal.Pequeno,
                                                                    Botao_Focado:=Me.B_Atribuir_Cobranca)
                                                 End Try
                                             End Sub

        _Busca.Abrir_Selecao(Me.Tela_Raiz, Me.Tela_Em_Si, Me.B_Avancar, "", Nothing, Me.B_Atribuir_Cobranca, False, True, True, True, True)
    End Sub

    ''' <summary>
    ''' The other-accounts list is created on the first click only and then kept; every click
    ''' toggles the panel.
    ''' </summary>
    Public Sub B_Demais_Contas_Click() Handles B_Demais_Contas.Click
        If Me.Grid_Demais_Contas.Children.Count = 0 Then
            Me.Grid_Demais_Contas.Children.Add(New UC_Cobranca_Manutencao_Lista_Demais_Contas)
        End If
        Me.Mostra_Aba_Demais_Contas()
    End Sub

    Private Sub B_Avancar_Click() Handles B_Avancar.Click
        ' Advancing needs at least one selected row; F2 reaches this check through the same
        ' method.
        If Me.DataGrid_Cobranca_Cliente.SelectedItems.Count = 0 Then
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção",
                           "Selecione ao menos uma conta para avançar o passo.",
                           Tamanho:=Tamanhos_Dialogo_Modal.Pequeno,
                           Botao_Focado:=Me.B_Avancar)
            Exit Sub
        End If

        Chama_Tela_Avancar_Passo_Cobranca()
    End Sub

    Private Sub B_Buscar_Click() Handles B_Buscar.Click

        Buscar_Tela_Pai()

    End Sub

    ''' <summary>
    ''' Hides this screen and, once the hide finishes, moves focus to the next element in Tela_Pai.
    ''' </summary>
    Private Async Sub Buscar_Tela_Pai()

        Modulo_Animacoes.Ocultar_Tela(Me, Callback:=Sub() Me.Tela_Pai.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next)))
    End Sub

    Private Sub DataGrid_Cobranca_Cliente_SelectionChanged(sender As Object, e As Xceed.Wpf.DataGrid.DataGridSelectionChangedEventArgs) Handles DataGrid_Cobranca_Cliente.SelectionChanged

        Alterou_Selecao_Grid()

    End Sub


    ''' <summary>The accounts chosen in the grid, of one customer, become the controller's choice with their summary.</summary>
    Private Sub Alterou_Selecao_Grid()
        Selecionar_Contas()
    End Sub

    Private Sub B_Pegar_Cobranca_Click(sender As Object, e As RoutedEventArgs) Handles B_Pegar_Cobranca.Click

        Pegar_Cobranca()

    End Sub

    Private Sub B_Atualizar_Click(sender As Object, e As RoutedEventArgs) Handles B_Atualizar.Click
        Atualiza_Grid()
    End Sub

    ''' <summary>
    ''' The search runs synchronously between the spinner's show and hide, and both paths hide the
    ''' spinner. After a failure, focus moves to the next element through the callback passed to the
    ''' dialog.
    ''' </summary>
    Private Sub Atualiza_Grid()
        Try
            Insere_Espera_Circular_Pesquisa()

            Me.Controlador.Pesquisar_Contas_Em_Cobranca()

            Oculta_Espera_Circular_Pesquisa()

        Catch ex As Exception
            Oculta_Espera_Circular_Pesquisa()
            Dim _Callback As Dialogo.CallBack_Opcional = Sub() Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si,
                "Atenção", ex.Message, Nothing, Nothing, False, "",
                Tamanhos_Dialogo_Modal.Pequeno, Nothing, Nothing, _Callback,
                "", TextAlignment.Center, False, True, False)
        End Try
    End Sub

    Private Sub B_Atualizar_Passos_Click(sender As Object, e As RoutedEventArgs) Handles B_Atualizar_Passos.Click
        ' Restarting needs at least one selected row, and the user must confirm it; "Não" is the
        ' default button, so the destructive choice is never preselected.
        If Me.DataGrid_Cobranca_Cliente.SelectedItems.Count = 0 Then
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção",
                          "Selecione ao menos uma conta para atualizar.",
                          Tamanho:=Tamanhos_Dialogo_Modal.Pequeno,
                          Botao_Focado:=Me.B_Atualizar_Passos)
            Exit Sub
        Else
            Dim _Atualizar As New Dialogo(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção",
                                          "Essa operação não poderá ser desfeita e todas as informações atuais de cobrança selecionadas e suas anteriores são perdidas. Deseja continuar?",
                                          {"Sim", "Não"}, New String() {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", Botao_Focado:=Me.B_Atualizar_Passos)
            AddHandler _Atualizar.Dialogo_Concluido, Async Sub(d, args)
                                                         Select Case args.Botao_Clicado
                                                             Case "Sim"
                                                                 Me.Insere_Espera_Circular_Pesquisa()
                                                                 Try
                                                                     ' The selected steps are restarted and the account
                                                                     ' list is then reloaded, both off the UI thread and
                                                                     ' in that order, so the refresh sees the restarted
                                                                     ' steps.
                                                                     Await Task.Run(Sub() Me.Controlador.Reinicia_Passos_Selecionados())
                                                                     Await Task.Run(Function() ManutencaoFinanceiro.PesquisarContasCobrancaAsync(Me.Controlador))
                                                                 Catch ex As Exception
                                                                     Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", ex.Message, Tamanho:=Tamanhos_Dialogo_Modal.Medio)
                                                                 Finally
                                                                     ' Finally hides the spinner whether the restart and
                                                                     ' refresh succeed or fail.
                                                                     Me.Oculta_Espera_Circular_Pesquisa()
                                                                 End Try
                                                         End Select
                                                     End Sub

        End If
    End Sub

    Private Sub B_Ajuda_Importa_Passos_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Importa_Passos.MouseUp
        ' The Static popup stays alive between clicks; a new one is created and shown only when
        ' none exists or the last one is inactive, so clicking while it is open does nothing.
        Static _Ajuda_Planilha As Ajuda_Contas_Receber_Importa_Passos
        If _Ajuda_Planilha Is Nothing _
        OrElse _Ajuda_Planilha.Situacao = JaltaRioPopup_Situacao.Inativo Then
            _Ajuda_Planilha = New Ajuda_Contas_Receber_Importa_Passos
            _Ajuda_Planilha.Mostrar(Me, Me.B_Ajuda_Importa_Passos)
        End If
    End Sub

    Private Sub Tela_Cobranca_Manutencao_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' A Static local in an instance method belongs to that instance, so the initial focus move
        ' runs only on the first Loaded, even if the screen is loaded again.
        Static _loadStarted As Boolean = False
        If _loadStarted Then Exit Sub
        _loadStarted = True
        Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
    End Sub

    Private Sub Tela_Cobranca_Manutencao_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Keys are marked handled by default, and the Else branch clears the flag, so only F2, F11
        ' and Escape are consumed. F2 and F11 act only while their buttons are enabled.
        e.Handled = True
        Select Case e.Key
            Case Key.F2
                If Me.B_Avancar.IsEnabled Then B_Avancar_Click()
            Case Key.F11
                If Me.B_Buscar.IsEnabled Then B_Buscar_Click()
            Case Key.Escape
                ' Escape hides this screen without the callback that Buscar_Tela_Pai uses to move
                ' focus into the parent.
                Modulo_Animacoes.Ocultar_Tela(Me)
            Case Else
                e.Handled = False
        End Select

    End Sub
#End Region

End Class
