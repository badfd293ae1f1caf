' Dockable screen that lists pending credit records through a lazily created controller, which
' also serves as the data context and runs an automatic search on construction. Double-clicking a
' list item opens a customer screen in edit mode on that record's credit page. The Chamou_Cliente
' flag keeps further double-clicks from opening another screen until the opened one closes or
' fails to open. Opening grows the host element, or the host window, to the customer screen's
' minimums; closing shrinks it back to this screen's minimums and searches again. The refresh
' button, F1, F2, Escape and the help button drive search, help, closing and the help popup, and
' searches can be logged.
Imports System.Windows
Imports System.Windows.Input
Imports S9_Classes.Excecao
Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Ambiente
Imports S9_Funcoes
Imports S9_Utilitarios_Dados.Funcoes_Util_Dados
Imports S9_Recursos
Imports S9_Utilitarios_Dados
Imports S9_Ambiente.Enumerador
Imports JaltaRioControls

Public Class Tela_Analise_Credito_Pendente
    Inherits JaltaRioTela_Acoplavel

    'Variáveis
    Private Chamou_Cliente As Boolean = False

    'Construtor
    Public Sub New()
        'Inicia os componentes da tela
        Me.InitializeComponent()
        'Define o Datacontext no controlador
        Me.DataContext = Controlador
        ' The Controlador getter read on the previous line already created the instance, so the
        ' binding and this search use the same object.
        Me.Controlador.Pesquisar_Automaticamente()
    End Sub

    'Propriedades
    Public ReadOnly Property Tela_Enum As Tela_Origem_Logs
        Get
            Return Tela_Origem_Logs.Analise_de_Credito_Pendente
        End Get
    End Property
    ''' <summary>
    ''' Declared WithEvents so Handles clauses can subscribe to its events; only the Controlador
    ''' getter assigns it.
    ''' </summary>
    Private WithEvents _Controlador As S9_Classes.Classe_Analise_Credito_Pendente
    Public ReadOnly Property Controlador As S9_Classes.Classe_Analise_Credito_Pendente
        Get
            ' Lazy creation: the first read, made in the constructor, creates the single instance
            ' that every later read returns.
            If _Controlador Is Nothing Then
                _Controlador = New S9_Classes.Classe_Analise_Credito_Pendente
            End If
            Return _Controlador
        End Get
    End Property

    'Funções
    Private Sub Prepara_Chamar_Tela_Cli_For(ByVal Item As Cli_For_Ficha_Credito)
        ' Any exception while building or showing the screen resets the guard and shows its
        ' message in a small modal dialog, so a failed open does not block later double-clicks.
        Try
            'Cria e prepara uma tela de CLiFor
            Dim CustomerScreen = New Tela_Cli_For()
            'Adiciona o tratador de evento
            AddHandler CustomerScreen.Editar_Terminou, Sub()
                                                           ' When editing ends, the credit page is selected
                                                           ' again, but only while the slider menu still has a
                                                           ' host.
                                                           If CustomerScreen.Slider_Menu.Host IsNot Nothing Then
                                                               CustomerScreen.Slider_Menu.Seleciona_UserControl(Of UC_Cli_For_Credito)(Nothing, Nothing)
                                                           End If
                                                       End Sub
            'Instancia o Controlador da mesma
            CustomerScreen.Controlador_Cli_For = New Classe_Cli_For()
            'Cria uma linha de credito
            CustomerScreen.Controlador_Cli_For.Nova_Linha()
            ' Blank rows are created on both the customer controller and its credit controller
            ' before Editar is called with the record's Ordem.
            CustomerScreen.Controlador_Cli_For.Controlador_Credito.Nova_Linha()
            'Exibe a tela sem o MenuBusca
            CustomerScreen.Exibir_Sem_Tela_Busca(Tela_Raiz, Tela_Em_Si, Visibility.Collapsed, "", False, Ambiente.Estilo_Borda_Fundo_Modulos.Padrao, Nothing, Menu_Pai)
            'Entra em modo de edição com o item selecionado
            CustomerScreen.Editar(Item.Ordem, False, Item.Ordem, True)
            'Cria o tratador de evento de fim de animação de fechar da tela de CliFor
            AddHandler CustomerScreen.Fechou_Tela, Sub()
                                                       ' On close, the customer screen is hidden first,
                                                       ' then the height and width shrink back to this
                                                       ' screen's minimums, both animations started
                                                       ' together.
                                                       Ocultar_Tela(CustomerScreen, 300, 0, True, Nothing, False, Nothing)
                                                       Dim Janela As Window = Me.Janela_Responsavel
                                                       Dim AnimatedElement As FrameworkElement = Me.Tela_Raiz
                                                       ' When the screen sits in a JaltaRioJanela_Host, the
                                                       ' window itself is animated. It takes the list's
                                                       ' minimums so it cannot shrink below them.
                                                       If TypeOf (Janela) Is JaltaRioControls.JaltaRioJanela_Host Then
                                                           AnimatedElement = Janela
                                                           AnimatedElement.MinHeight = Me.Tela_Raiz.MinHeight
                                                           AnimatedElement.MinWidth = Me.Tela_Raiz.MinWidth
                                                       End If
                                                       ' Each completion callback sets the final size as a
                                                       ' plain value, so the element keeps this screen's
                                                       ' minimum size once the animation is done.
                                                       Animar_Altura(AnimatedElement, CInt(AnimatedElement.ActualHeight), CInt(Me.Tela_Raiz.MinHeight), Nothing, 200, 0,
                                                                     Sub()
                                                                         AnimatedElement.Height = Me.Tela_Raiz.MinHeight
                                                                     End Sub, False)
                                                       Animar_Largura(AnimatedElement, CInt(AnimatedElement.ActualWidth), CInt(Me.Tela_Raiz.MinWidth), Nothing, 200, 0,
                                                                      Sub()
                                                                          AnimatedElement.Width = Me.Tela_Raiz.MinWidth
                                                                          ' Focus returns to the refresh button only after the
                                                                          ' width animation completes.
                                                                          Me.B_Remonta_Lista.Focus()
                                                                      End Sub, False)
                                                       ' Searches again once the customer screen closes, so
                                                       ' the list reflects any change made there.
                                                       Me.Controlador.Pesquisar()
                                                       ' The guard is cleared here or when opening fails. Until
                                                       ' the customer screen closes, double-clicks open
                                                       ' nothing.
                                                       Chamou_Cliente = False
                                                   End Sub
            'Define o Minimo da Tela
            CustomerScreen.MinHeight = 532
            ' These are the minimums the host grows to; Inicia_Animacao adds 20 to each, so the
            ' target becomes 928 wide by 552 high.
            CustomerScreen.MinWidth = 908
            'Inicia a animação de aparecimento
            Inicia_Animacao(CustomerScreen, Sub()
                                            End Sub)
        Catch ex As Exception
            Chamou_Cliente = False
            Dialogo.Exibir(Tela_Em_Si, Tela_Raiz, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Nothing, Nothing, "", TextAlignment.Center, False, True, False)
        End Try
    End Sub
    ''' <summary>
    ''' Grows the host (this screen's root, or the window when it is a JaltaRioJanela_Host) to the
    ''' customer screen's minimums: width first, then height inside the width's completion, and
    ''' finally selects the credit page.
    ''' </summary>
    Private Sub Inicia_Animacao(ByVal CustomerScreen As Tela_Cli_For, ByVal Callback As Animacoes.Opacidade_CallBack)
        Dim AnimatedElement As FrameworkElement
        Dim Janela As Window
        Janela = Me.Janela_Responsavel
        'Prepara a Animação de Crescimento
        AnimatedElement = Me.Tela_Raiz
        ' The extra 20 matches the padding of 10 on each side that is set once the width is
        ' reached.
        CustomerScreen.MinHeight += 20
        CustomerScreen.MinWidth += 20
        'Registra qual janela essa tela está atrelada
        If TypeOf (Janela) Is JaltaRioControls.JaltaRioJanela_Host Then
            AnimatedElement = Janela
        End If
        'Anima o crescimento
        Animar_Largura(AnimatedElement, CInt(AnimatedElement.ActualWidth), CInt(CustomerScreen.MinWidth), Nothing, 200, 0,
                       Sub()
                           ' Once the width is reached, the customer screen is made fully
                           ' transparent, its options menu and info button are collapsed, and
                           ' padding is added before the height starts to grow.
                           CustomerScreen.Opacity = 0
                           CustomerScreen.Menu_Opcoes_Clientes.Visibility = Visibility.Collapsed
                           CustomerScreen.B_Informacoes.Visibility = Visibility.Collapsed
                           CustomerScreen.Padding = New Thickness(10, 10, 10, 10)
                           ' Passing Nothing to BeginAnimation removes the running animations, so
                           ' the next animation starts from the current size and the plain values
                           ' set later take effect.
                           AnimatedElement.BeginAnimation(FrameworkElement.HeightProperty, Nothing)
                           AnimatedElement.BeginAnimation(FrameworkElement.WidthProperty, Nothing)
                           Animar_Altura(AnimatedElement, CInt(AnimatedElement.ActualHeight), CInt(CustomerScreen.MinHeight), Nothing, 200, 0,
                                         Sub()
                                             AnimatedElement.BeginAnimation(FrameworkElement.HeightProperty, Nothing)
                                             AnimatedElement.BeginAnimation(FrameworkElement.WidthProperty, Nothing)
                                             ' With both animations removed, the minimums are set
                                             ' as plain values so the size holds; the credit page
                                             ' is selected last.
                                             AnimatedElement.Height = CustomerScreen.MinHeight
                                             AnimatedElement.Width = CustomerScreen.MinWidth
                                             CustomerScreen.Slider_Menu.Seleciona_UserControl(Of UC_Cli_For_Credito)(Nothing, Nothing)
                                         End Sub, False)
                       End Sub, False)
    End Sub

    'Tratadores de Eventos
    'Botões
    Private Sub B_Remonta_Lista_Click() Handles B_Remonta_Lista.Click
        ' Searches, then sets Cancela_Pesquisa_Automatica to the opposite of
        ' Remontar_Automaticamente; the optional log entry records the list count after the search
        ' call.
        Me.Controlador.Pesquisar_Automaticamente()
        If Me.Controlador.Remontar_Automaticamente Then
            Me.Controlador.Cancela_Pesquisa_Automatica = False
        Else
            Me.Controlador.Cancela_Pesquisa_Automatica = True
        End If
        'Se estiver ativo o log
        If Ambiente.Filial_Atual.Instancia.Gravar_Log Then
            'Grava o log
            Grava_Log("Buscou registro(s)", Tipo_Log.Extra, "Registros Encontrados: " & Controlador.Lista.Count)
        End If
    End Sub
    'Controles
    Private Sub Lista_Fichas_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles Lista_Fichas.MouseDoubleClick
        'Se o usuário escolheu realmente uma opção na Lista
        If Lista_Fichas.SelectedItem IsNot Nothing Then
            ' The record opens only when the double-click fell on an item of the list.
            If Funcoes.Verifica_Se_Clicou_ListBoxItem(e) Then
                Dim Item_Selecionado As Cli_For_Ficha_Credito
                Item_Selecionado = Lista_Fichas.SelectedItem
                ' The guard is set before opening, so a second double-click while the screen is
                ' still opening does nothing.
                If Not Chamou_Cliente Then
                    Chamou_Cliente = True
                    Prepara_Chamar_Tela_Cli_For(Item_Selecionado)
                End If
            End If
        End If
    End Sub
    'Teclas de Atalho
    Private Sub Tela_Analise_Credito_Pendente_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Marked as handled up front; only keys that fall to Case Else are passed on to other
        ' handlers.
        e.Handled = True
        Select Case e.Key
            Case Key.F1
                Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)
            Case Key.F2
                ' F2 reuses the refresh button's handler, including its log entry.
                B_Remonta_Lista_Click()
            Case Key.Escape
                Me.Cabecalho.Fechar()
            Case Else
                e.Handled = False
        End Select
    End Sub

    'Ajuda
    Private Sub B_Ajuda_Analise_Credito_Pendente_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Analise_Credito_Pendente.MouseDown
        'Exibe a ajuda
        If mPopup_Ajuda_Analise_Credito_Pendente Is Nothing OrElse mPopup_Ajuda_Analise_Credito_Pendente.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Oculto Then
            'Se já foi exibido ou nunca exibido, cria um novo
            mPopup_Ajuda_Analise_Credito_Pendente = New Ajuda_Analise_Credito_Pendente
            ' A new popup is created only when none exists or the last one is hidden, so a click
            ' while it is shown does nothing.
            mPopup_Ajuda_Analise_Credito_Pendente.Mostrar(Me, B_Ajuda_Analise_Credito_Pendente, Nothing)
        End If
    End Sub
    ''' <summary>
    ''' Holds the last help popup; it stays Nothing until the help button is first clicked.
    ''' </summary>
    Dim mPopup_Ajuda_Analise_Credito_Pendente As Ajuda_Analise_Credito_Pendente

    'Eventos de Tela
    Private Sub Tela_Analise_Credito_Pendente_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' A Static local keeps its value across Loaded events of this instance, while focus moves
        ' to the refresh button on every load.
        Static _Carregada As Boolean
        Me.B_Remonta_Lista.Focus()
        If Not _Carregada Then
            _Carregada = True
        End If
    End Sub

    'Logs
    Public Sub Grava_Log(ByVal Descricao As String, ByVal Tipo As Tipo_Log, Optional ByVal Detalhe As String = "")
        ' Writes to the Comercial module at movement level, tagged with this screen's origin and
        ' the current branch's Ordem, with the other numeric arguments passed as 0.
        Gravar_Log(Modulo_Log.Comercial, Tela_Enum, Tipo, Nivel_Log.Movimento, Descricao, 0, 0, Detalhe, Filial_Atual.Instancia.Ordem, 0, False)
    End Sub

End Class
