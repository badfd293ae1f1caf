' Code-behind for a WPF notice board that shows one tab per area (Avisos, Cadastros, Movimento,
' Financeiro, Escritorio) in the Slider control, all bound to the shared Classe_Quadro_Avisos
' instance. The constructor wires each tab's user control to this screen and disables tabs whose
' notice flags are all off for the employee. Changing the selected tab refreshes only that tab's
' grids, while totals are recalculated asynchronously on the controller at startup and when
' B_Atualizar is clicked. Toggle buttons jump to a tab and are cleared again once a tab item
' reports it was selected.
Imports S9_Classes
Imports JaltaRioControls
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

''' <summary>
''' Window class that implements INotifyPropertyChanged, though only the Controlador setter raises
''' PropertyChanged.
''' </summary>
Public Class CountSearchScreen
    Implements INotifyPropertyChanged
    ''' <summary>
    ''' Assigning through this setter notifies bindings; the constructor writes _Controlador
    ''' directly, so no notification is raised there.
    ''' </summary>
    Public Property Controlador As Classe_Quadro_Avisos
        Set(ByVal value As Classe_Quadro_Avisos)
            _Controlador = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Controlador"))
        End Set
        Get
            Return _Controlador
        End Get
    End Property
    Private _Controlador As Classe_Quadro_Avisos
    Private _UC_Telas_Outros As UC_Telas_Outros
    Private _UC_Telas_Configuracoes As UC_Telas_Configuracoes
    Private _UC_Telas_Escritorio As UC_Telas_Escritorio
    Private _UC_Telas_Financeiro As UC_Telas_Financeiro
    Private _UC_Telas_Movimento As UC_Telas_Movimento
    Private _UC_Telas_Sistemas As UC_Telas_Sistemas
    ''' <summary>
    ''' The five Pesquisando flags start True and are only read through the read-only properties
    ''' below in this class.
    ''' </summary>
    Private _Pesquisando_Movimento As Boolean = True
    Private _Pesquisando_Cadastro As Boolean = True
    Private _Pesquisando_Financeiro As Boolean = True
    Private _Pesquisando_Escritorio As Boolean = True
    Private _Pesquisando_Sistema As Boolean = True
    Dim _Tot_Cadastro As Integer
    Public ReadOnly Property Pesquisando_Movimento As Boolean
        Get
            Return _Pesquisando_Movimento
        End Get
    End Property
    Public ReadOnly Property Pesquisando_Cadastro As Boolean
        Get
            Return _Pesquisando_Cadastro
        End Get
    End Property
    Public ReadOnly Property Pesquisando_Financeiro As Boolean
        Get
            Return _Pesquisando_Financeiro
        End Get
    End Property
    Public ReadOnly Property Pesquisando_Escritorio As Boolean
        Get
            Return _Pesquisando_Escritorio
        End Get
    End Property
    Public ReadOnly Property Pesquisando_Sistema As Boolean
        Get
            Return _Pesquisando_Sistema
        End Get
    End Property

    Public Sub New()
        InitializeComponent()

        ' The controller must be set before Configurar_UserControls, which reads its
        ' Configuracoes_Funcionarios and hands it out as DataContext.
        _Controlador = Classe_Quadro_Avisos.Instancia
        ' The user-control fields are filled before SelectedIndex is changed, because a selection
        ' change runs Atualiza_Tela_Atual, which calls methods on those fields.
        Configurar_UserControls()
        ' The tab the employee chose to see first ("Exibir na tela inicial" of his notices).
        Slider.SelectedIndex = Controlador.Configuracoes_Funcionarios.ABA_TELA_INICIAL

        ' The tab's DataContext is set after the initial index, so the first selection is handled
        ' before bindings see the controller.
        Slider.DataContext = Controlador

        ' This is not awaited, so the constructor returns while the totals are still being
        ' computed.
        Calcula_Totais()

    End Sub
    ''' <summary>
    ''' Fetches each tab's user control from Slider, binds its inner menu to the controller and
    ''' passes this screen to Configurar. Each tab is then disabled when every flag that feeds it is
    ''' False.
    ''' </summary>
    Private Sub Configurar_UserControls()
        _UC_Telas_Outros = Slider.Retorna_UserControl(Of UC_Telas_Outros)()
        _UC_Telas_Outros.Slider_Menu.DataContext = Controlador
        _UC_Telas_Outros.Configurar(Me)

        _UC_Telas_Escritorio = Slider.Retorna_UserControl(Of UC_Telas_Escritorio)()
        _UC_Telas_Escritorio.Slider_Menu.DataContext = Controlador
        _UC_Telas_Escritorio.Configurar(Me)

        _UC_Telas_Financeiro = Slider.Retorna_UserControl(Of UC_Telas_Financeiro)()
        _UC_Telas_Financeiro.Slider_Menu.DataContext = Controlador
        _UC_Telas_Financeiro.Configurar(Me)

        _UC_Telas_Movimento = Slider.Retorna_UserControl(Of UC_Telas_Movimento)()
        _UC_Telas_Movimento.Slider_Menu.DataContext = Controlador
        _UC_Telas_Movimento.Configurar(Me)

        _UC_Telas_Sistemas = Slider.Retorna_UserControl(Of UC_Telas_Sistemas)()
        ' The Sistemas control is configured without a Slider_Menu DataContext, unlike the four
        ' above.
        _UC_Telas_Sistemas.Configurar(Me)

        ' The Cadastros content is disabled only when both flags are False. If either flag is
        ' True, the tab stays usable.
        If Controlador.Configuracoes_Funcionarios.CONTATOS_PENDENTES = False And Controlador.Configuracoes_Funcionarios.ANIVERSARIOS_FUNCIONARIOS_ATE_UMA_SEMANA = False Then
            Cadastros.UserControl.IsEnabled = False
        End If

        ' With And, every flag is evaluated, but for plain Booleans the result matches AndAlso.
        If Controlador.Configuracoes_Funcionarios.VER_A_FAZER = False And
             Controlador.Configuracoes_Funcionarios.VER_ANIVERSARIANTES_DIA = False And
             Controlador.Configuracoes_Funcionarios.VER_COMPROMISSOS_DIA = False And
             Controlador.Configuracoes_Funcionarios.VER_DOCUMENTOS_VENCIDOS = False And
             Controlador.Configuracoes_Funcionarios.VER_MENSAGENS_NAO_LIDAS = False Then
            Escritorio.UserControl.IsEnabled = False
        End If

        If Controlador.Configuracoes_Funcionarios.CONTAGENS_ESTOQUE_ANDAMENTO = False AndAlso
             Controlador.Configuracoes_Funcionarios.PEDIDOS_COMPRA_NAO_RECEBIDOS = False AndAlso
             Controlador.Configuracoes_Funcionarios.PRODUTOS_ESTOQUE_ZERO_NEGATIVO = False Then
            Movimento.UserControl.IsEnabled = False
        End If

        ' Financeiro stays enabled if any one of its eight flags is True.
        If Controlador.Configuracoes_Funcionarios.CARTOES_A_RECEBER = False And Controlador.Configuracoes_Funcionarios.CHEQUES_A_DEPOSITAR = False _
            And Controlador.Configuracoes_Funcionarios.CONTAS_A_PAGAR = False And Controlador.Configuracoes_Funcionarios.CONTAS_A_RECEBER = False _
            And Controlador.Configuracoes_Funcionarios.PASSOS_COBRANCAS_FATURA = False And Controlador.Configuracoes_Funcionarios.TITULOS_A_SEREM_RETIRADOS_PROTESTO = False _
            And Controlador.Configuracoes_Funcionarios.TITULOS_EM_PROTESTO_NAO_RECEBIDOS = False And Controlador.Configuracoes_Funcionarios.SALDO_CAIXAS = False Then
            Financeiro.UserControl.IsEnabled = False
        End If

        If Controlador.Configuracoes_Funcionarios.VER_AVISOS_SISTEMA = False Then
            ' Here the tab item itself is disabled, not its inner UserControl as for the other
            ' tabs.
            Avisos.IsEnabled = False
        End If

    End Sub
    Private Sub Selection_Changed(sender As Object, e As SelectionChangedEventArgs) Handles Slider.SelectionChanged
        Atualiza_Tela_Atual()
    End Sub

    ''' <summary>
    ''' Dispatches on the selected item's Name. A selection that is not a JaltaRioSliderItem, or has
    ''' an unlisted name, refreshes nothing.
    ''' </summary>
    Public Sub Atualiza_Tela_Atual()
        Dim slider_item As JaltaRioSliderItem = TryCast(Slider.SelectedItem, JaltaRioSliderItem)
        If slider_item Is Nothing Then Exit Sub
        Select Case slider_item.Name
            Case "Avisos"
                ' The Avisos tab has a single grid, refreshed without an index.
                _UC_Telas_Sistemas.Atualizar_Grid()

            Case "Cadastros"
                ' The index passed picks which grid of the control to reload: Cadastros has two (0
                ' and 1), Movimento three, Financeiro nine (0 to 8) and Escritorio five (0 to 4).
                _UC_Telas_Outros.Atualizar_Grid(0)
                _UC_Telas_Outros.Atualizar_Grid(1)
            Case "Movimento"
                _UC_Telas_Movimento.Atualizar_Grid(0)
                _UC_Telas_Movimento.Atualizar_Grid(1)
                _UC_Telas_Movimento.Atualizar_Grid(2)
            Case "Financeiro"
                _UC_Telas_Financeiro.Atualizar_Grid(0)
                _UC_Telas_Financeiro.Atualizar_Grid(1)
                _UC_Telas_Financeiro.Atualizar_Grid(2)
                _UC_Telas_Financeiro.Atualizar_Grid(3)
                _UC_Telas_Financeiro.Atualizar_Grid(4)
                _UC_Telas_Financeiro.Atualizar_Grid(5)
                _UC_Telas_Financeiro.Atualizar_Grid(6)
                _UC_Telas_Financeiro.Atualizar_Grid(7)
                _UC_Telas_Financeiro.Atualizar_Grid(8)
            Case "Escritorio"
                _UC_Telas_Escritorio.Atualizar_Grid(0)
                _UC_Telas_Escritorio.Atualizar_Grid(1)
                _UC_Telas_Escritorio.Atualizar_Grid(2)
                _UC_Telas_Escritorio.Atualizar_Grid(3)
                _UC_Telas_Escritorio.Atualizar_Grid(4)
        End Select
    End Sub

#Region "Evento implementado"


    Private Sub Tela_Grade_Avisos_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' The event is marked handled up front and released in Case Else, so only Escape is
        ' consumed and every other key keeps routing.
        e.Handled = True
        Select Case (e.Key)
            Case Key.Escape
                ' Escape closes the screen through the header control.
                Cabecalho.Fechar()
            Case Else
                e.Handled = False
        End Select

    End Sub
    Private Sub Tela_Grade_Avisos_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Moves keyboard focus to the next element after Slider in tab order once the window is
        ' loaded, so key presses start inside this screen.
        Slider.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
    End Sub

    Private Sub B_Atualizar_Click(sender As Object, e As RoutedEventArgs) Handles B_Atualizar.Click
        Atualizar_Controladores()
    End Sub

    ''' <summary>
    ''' Async Sub: the click handler returns before the totals finish. An exception from the awaited
    ''' call surfaces on the UI context instead of reaching the caller.
    ''' </summary>
    Private Async Sub Atualizar_Controladores()
        Await Controlador.Calcula_Totais()
    End Sub

    Private Sub Toggle_Cadastro_Click(sender As Object, e As RoutedEventArgs) Handles Toggle_Cadastro.Click
        ' Indices 1 to 4 map to Cadastros, Movimento, Financeiro and Escritorio, matching the
        ' order the Selected handlers below are attached to.
        Slider.SelectedIndex = 1
    End Sub
    Private Sub Toggle_Movimento_Click(sender As Object, e As RoutedEventArgs) Handles Toggle_Movimento.Click
        Slider.SelectedIndex = 2
    End Sub
    Private Sub Toggle_Financeiro_Click(sender As Object, e As RoutedEventArgs) Handles Toggle_Financeiro.Click
        Slider.SelectedIndex = 3
    End Sub
    Private Sub Toggle_Escritorio_Click(sender As Object, e As RoutedEventArgs) Handles Toggle_Escritorio.Click
        Slider.SelectedIndex = 4
    End Sub

    Private Sub Movimento_Selected(sender As Object, e As RoutedEventArgs) Handles Movimento.Selected
        ' Each tab's Selected handler clears all five toggles. A toggle is therefore checked only
        ' between its click and the moment the chosen tab reports selection.
        Toggle_Movimento.IsChecked = False
        Toggle_Cadastro.IsChecked = False
        Toggle_Financeiro.IsChecked = False
        Toggle_Escritorio.IsChecked = False
        Toggle_Sistema.IsChecked = False
    End Sub
    Private Sub Outros_Selected(sender As Object, e As RoutedEventArgs) Handles Cadastros.Selected
        Toggle_Movimento.IsChecked = False
        Toggle_Cadastro.IsChecked = False
        Toggle_Financeiro.IsChecked = False
        Toggle_Escritorio.IsChecked = False
        Toggle_Sistema.IsChecked = False
    End Sub
    Private Sub Financeiro_Selected(sender As Object, e As RoutedEventArgs) Handles Financeiro.Selected
        Toggle_Movimento.IsChecked = False
        Toggle_Cadastro.IsChecked = False
        Toggle_Financeiro.IsChecked = False
        Toggle_Escritorio.IsChecked = False
        Toggle_Sistema.IsChecked = False
    End Sub
    Private Sub Escritorio_Selected(sender As Object, e As RoutedEventArgs) Handles Escritorio.Selected
        Toggle_Movimento.IsChecked = False
        Toggle_Cadastro.IsChecked = False
        Toggle_Financeiro.IsChecked = False
        Toggle_Escritorio.IsChecked = False
        Toggle_Sistema.IsChecked = False
    End Sub
    Private Sub Sistema_Selected(sender As Object, e As RoutedEventArgs) Handles Avisos.Selected
        Toggle_Movimento.IsChecked = False
        Toggle_Cadastro.IsChecked = False
        Toggle_Financeiro.IsChecked = False
        Toggle_Escritorio.IsChecked = False
        Toggle_Sistema.IsChecked = False
    End Sub
#End Region

#Region "Implementacao Interface"
    ''' <summary>
    ''' Same fire-and-forget call as Atualizar_Controladores, used by the constructor.
    ''' </summary>
    Private Async Sub Calcula_Totais()
        Await Controlador.Calcula_Totais()
    End Sub

#End Region

    ''' <summary>
    ''' Raised only by the Controlador setter, with the property name "Controlador".
    ''' </summary>
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
End Class
