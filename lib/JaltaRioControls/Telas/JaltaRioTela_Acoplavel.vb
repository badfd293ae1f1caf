''' <summary>
''' Base of the program's screens. A screen lives either docked in the work area of the main menu
''' (JaltaRioMenu_Principal) or undocked in its own window (JaltaRioJanela_Host), and can move between the two.
''' Configurar tells it its menu, the menu item it was opened from (shown again when it closes) and its title.
''' </summary>
Public Class JaltaRioTela_Acoplavel
    Inherits UserControl

#Region "Dependency properties"

    Public Shared ReadOnly TitleProperty As DependencyProperty = DependencyProperty.Register("Title", GetType(String), GetType(JaltaRioTela_Acoplavel), New PropertyMetadata(Nothing, AddressOf Title_Alterado))
    Public Shared ReadOnly IconProperty As DependencyProperty = DependencyProperty.Register("Icon", GetType(ImageSource), GetType(JaltaRioTela_Acoplavel))
    Public Shared ReadOnly WindowStartupLocationProperty As DependencyProperty = DependencyProperty.Register("WindowStartupLocation", GetType(WindowStartupLocation), GetType(JaltaRioTela_Acoplavel), New PropertyMetadata(WindowStartupLocation.CenterOwner))
    Public Shared ReadOnly ResizeModeProperty As DependencyProperty = DependencyProperty.Register("ResizeMode", GetType(ResizeMode), GetType(JaltaRioTela_Acoplavel), New PropertyMetadata(ResizeMode.CanResize))
    Public Shared ReadOnly FocoProperty As DependencyProperty = DependencyProperty.Register("Foco", GetType(IInputElement), GetType(JaltaRioTela_Acoplavel))
    Public Shared ReadOnly JaltaRioSubTituloProperty As DependencyProperty = DependencyProperty.Register("JaltaRioSubTitulo", GetType(String), GetType(JaltaRioTela_Acoplavel))
    Public Shared ReadOnly Key_TypeProperty As DependencyProperty = DependencyProperty.Register("Key_Type", GetType(String), GetType(JaltaRioTela_Acoplavel))
    Public Shared ReadOnly mnemonic_tagProperty As DependencyProperty = DependencyProperty.Register("mnemonic_tag", GetType(String), GetType(JaltaRioTela_Acoplavel))

    ' Attached: the parts of a screen that the animations of the program act on.
    Public Shared ReadOnly Grid_ConteudoProperty As DependencyProperty = DependencyProperty.RegisterAttached("Grid_Conteudo", GetType(Object), GetType(JaltaRioTela_Acoplavel))
    Public Shared ReadOnly Grid_Conteudo_Em_SiProperty As DependencyProperty = DependencyProperty.RegisterAttached("Grid_Conteudo_Em_Si", GetType(Object), GetType(JaltaRioTela_Acoplavel))
    Public Shared ReadOnly Grid_HostProperty As DependencyProperty = DependencyProperty.RegisterAttached("Grid_Host", GetType(Object), GetType(JaltaRioTela_Acoplavel))
    Public Shared ReadOnly Grid_RaizProperty As DependencyProperty = DependencyProperty.RegisterAttached("Grid_Raiz", GetType(Object), GetType(JaltaRioTela_Acoplavel))

    Public Shared Function GetGrid_Conteudo(Elemento As DependencyObject) As Object
        Return Elemento.GetValue(Grid_ConteudoProperty)
    End Function
    Public Shared Sub SetGrid_Conteudo(Elemento As DependencyObject, Valor As Object)
        Elemento.SetValue(Grid_ConteudoProperty, Valor)
    End Sub
    Public Shared Function GetGrid_Conteudo_Em_Si(Elemento As DependencyObject) As Object
        Return Elemento.GetValue(Grid_Conteudo_Em_SiProperty)
    End Function
    Public Shared Sub SetGrid_Conteudo_Em_Si(Elemento As DependencyObject, Valor As Object)
        Elemento.SetValue(Grid_Conteudo_Em_SiProperty, Valor)
    End Sub
    Public Shared Function GetGrid_Host(Elemento As DependencyObject) As Object
        Return Elemento.GetValue(Grid_HostProperty)
    End Function
    Public Shared Sub SetGrid_Host(Elemento As DependencyObject, Valor As Object)
        Elemento.SetValue(Grid_HostProperty, Valor)
    End Sub
    Public Shared Function GetGrid_Raiz(Elemento As DependencyObject) As Object
        Return Elemento.GetValue(Grid_RaizProperty)
    End Function
    Public Shared Sub SetGrid_Raiz(Elemento As DependencyObject, Valor As Object)
        Elemento.SetValue(Grid_RaizProperty, Valor)
    End Sub

    ''' <summary>Window title used when the screen is undocked (Titulo when not set).</summary>
    Public Property Title As String
        Get
            Return CStr(GetValue(TitleProperty))
        End Get
        Set(value As String)
            SetValue(TitleProperty, value)
        End Set
    End Property

    Public Property Icon As ImageSource
        Get
            Return CType(GetValue(IconProperty), ImageSource)
        End Get
        Set(value As ImageSource)
            SetValue(IconProperty, value)
        End Set
    End Property

    Public Property WindowStartupLocation As WindowStartupLocation
        Get
            Return CType(GetValue(WindowStartupLocationProperty), WindowStartupLocation)
        End Get
        Set(value As WindowStartupLocation)
            SetValue(WindowStartupLocationProperty, value)
        End Set
    End Property

    Public Property ResizeMode As ResizeMode
        Get
            Return CType(GetValue(ResizeModeProperty), ResizeMode)
        End Get
        Set(value As ResizeMode)
            SetValue(ResizeModeProperty, value)
        End Set
    End Property

    ''' <summary>Element that receives the keyboard focus when the screen is shown.</summary>
    Public Property Foco As IInputElement
        Get
            Return CType(GetValue(FocoProperty), IInputElement)
        End Get
        Set(value As IInputElement)
            SetValue(FocoProperty, value)
        End Set
    End Property

    Public Property JaltaRioSubTitulo As String
        Get
            Return CStr(GetValue(JaltaRioSubTituloProperty))
        End Get
        Set(value As String)
            SetValue(JaltaRioSubTituloProperty, value)
        End Set
    End Property

    Public Property Key_Type As String
        Get
            Return CStr(GetValue(Key_TypeProperty))
        End Get
        Set(value As String)
            SetValue(Key_TypeProperty, value)
        End Set
    End Property

    Public Property mnemonic_tag As String
        Get
            Return CStr(GetValue(mnemonic_tagProperty))
        End Get
        Set(value As String)
            SetValue(mnemonic_tagProperty, value)
        End Set
    End Property

    Private Shared Sub Title_Alterado(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim Tela = DirectCast(d, JaltaRioTela_Acoplavel)
        If Tela._Janela_Host IsNot Nothing Then Tela._Janela_Host.Title = Tela.Titulo_Janela
    End Sub

#End Region

#Region "Events"

    Public Event Concluiu_Acoplar(sender As Object, e As RoutedEventArgs)
    Public Event Concluiu_Desacoplar(sender As Object, e As RoutedEventArgs)
    Public Event Concluiu_Fechar(sender As Object, e As RoutedEventArgs)
    ''' <summary>The screen became the one the user works in (its window activated, or it was docked/shown).</summary>
    Public Event Ativou(sender As Object, e As ActivationEventArgs)
    ''' <summary>The user left the screen (its window deactivated, or another screen took the work area).</summary>
    Public Event Desativou(sender As Object, e As DeactivationEventArgs)
    ''' <summary>First time the screen is loaded, before Carregar_Tela.</summary>
    Public Event Carregando()
    ''' <summary>First time the screen is loaded: the screen loads its data.</summary>
    Public Event Carregar_Tela()

#End Region

    Private _Menu_Pai As JaltaRioMenu_Principal
    Private _Item_Anterior As JaltaRioMenu_Principal_Item
    Private _Titulo As String = ""
    Private _Nao_Exibir_Voltar As Boolean
    Private _Acoplado As Boolean
    Private _Carregada As Boolean
    Private _Ultimo_Foco As IInputElement
    Friend _Janela_Host As JaltaRioJanela_Host

    Public Sub New()
        Focusable = False
        AddHandler Loaded, AddressOf Tela_Loaded
        AddHandler Loaded, AddressOf Tela_Acoplavel_Loaded
        AddHandler Unloaded, AddressOf Tela_Acoplavel_Unloaded
        AddHandler PreviewGotKeyboardFocus, AddressOf Tela_PreviewGotKeyboardFocus
        AddHandler Ativou, AddressOf Tela_Ativou
        AddHandler Desativou, AddressOf Tela_Desativou
    End Sub

#Region "Configuration"

    ''' <summary>The main menu the screen belongs to.</summary>
    Public Property Menu_Pai As JaltaRioMenu_Principal
        Get
            Return _Menu_Pai
        End Get
        Set(value As JaltaRioMenu_Principal)
            _Menu_Pai = value
        End Set
    End Property

    ''' <summary>The menu item the screen was opened from; the menu goes back to it when the screen closes.</summary>
    Public Property Item_Anterior As JaltaRioMenu_Principal_Item
        Get
            Return _Item_Anterior
        End Get
        Set(value As JaltaRioMenu_Principal_Item)
            _Item_Anterior = value
        End Set
    End Property

    Public Property Titulo As String
        Get
            Return _Titulo
        End Get
        Set(value As String)
            _Titulo = If(value, "")
            If _Janela_Host IsNot Nothing Then _Janela_Host.Title = Titulo_Janela
        End Set
    End Property

    Private _Tela_Pai As Object

    ''' <summary>The screen this one was opened from or is shown inside (set, or else the nearest enclosing screen).</summary>
    Public Property Tela_Pai As Object
        Get
            If _Tela_Pai IsNot Nothing Then Return _Tela_Pai
            Dim Elemento As DependencyObject = VisualTreeHelper.GetParent(Me)
            Do While Elemento IsNot Nothing
                If TypeOf Elemento Is JaltaRioTela_Acoplavel Then Return Elemento
                Elemento = VisualTreeHelper.GetParent(Elemento)
            Loop
            Return Nothing
        End Get
        Set(value As Object)
            _Tela_Pai = value
        End Set
    End Property

    ''' <summary>True when the menu must not offer to go back to Item_Anterior while the screen is open.</summary>
    Public Property Nao_Exibir_Voltar As Boolean
        Get
            Return _Nao_Exibir_Voltar
        End Get
        Set(value As Boolean)
            _Nao_Exibir_Voltar = value
        End Set
    End Property

    ''' <summary>Minimum height of the window when undocked.</summary>
    Public Property Altura_Minima As Double = 0
    ''' <summary>Minimum width of the window when undocked.</summary>
    Public Property Largura_Minima As Double = 0
    ''' <summary>True when the screen gets no thumbnail in its menu item.</summary>
    Public Property Ignorar_Miniatura As Boolean = False
    ''' <summary>False hides the header's dock/undock button.</summary>
    Public Property Exibe_Desacoplar As Boolean = True
    ''' <summary>False makes the window of the undocked screen fixed in size.</summary>
    Public Property Exibir_Resize As Boolean = True

    Friend ReadOnly Property Titulo_Janela As String
        Get
            If Not String.IsNullOrEmpty(Title) Then Return Title
            Return Titulo
        End Get
    End Property

    ''' <summary>Sets the menu, the menu item the screen came from and its title before it is shown.</summary>
    Public Sub Configurar(Menu_Pai As JaltaRioMenu_Principal, Item_Anterior As JaltaRioMenu_Principal_Item, Titulo As String, Optional Nao_Exibir_Voltar As Boolean = False)
        Me.Menu_Pai = Menu_Pai
        Me.Item_Anterior = Item_Anterior
        Me.Titulo = Titulo
        Me.Nao_Exibir_Voltar = Nao_Exibir_Voltar
    End Sub

#End Region

#Region "Docking"

    ''' <summary>True while the screen is in the work area of the main menu (or placed inside another screen, which sets it).</summary>
    Public Property Acoplado As Boolean
        Get
            Return _Acoplado
        End Get
        Set(value As Boolean)
            _Acoplado = value
        End Set
    End Property

    ''' <summary>The window that shows the screen: the main window when docked, its JaltaRioJanela_Host when not.</summary>
    Public ReadOnly Property Janela_Responsavel As Window
        Get
            If _Janela_Host IsNot Nothing Then Return _Janela_Host
            Dim Janela = Window.GetWindow(Me)
            If Janela IsNot Nothing Then Return Janela
            If Application.Current IsNot Nothing Then Return Application.Current.MainWindow
            Return Nothing
        End Get
    End Property

    ''' <summary>Docks the screen in the work area of its menu.</summary>
    Public Sub Acoplar()
        If Menu_Pai Is Nothing Then Throw New InvalidOperationException("Menu pai não informado.")
        Menu_Pai.Acoplar(Me)
    End Sub

    ''' <summary>Undocks the screen into its own window (the call returns at once).</summary>
    Public Sub Desacoplar()
        If Menu_Pai IsNot Nothing Then
            Menu_Pai.Desacoplar(Me, False)
        Else
            JaltaRioMenu_Principal.Mostrar_Desacoplada(Nothing, Me, False)
        End If
    End Sub

    ''' <summary>Configures the screen and undocks it.</summary>
    Public Sub Desacoplar(Menu_Pai As JaltaRioMenu_Principal, Item_Anterior As JaltaRioMenu_Principal_Item, Titulo As String, Optional Nao_Exibir_Voltar As Boolean = False)
        Configurar(Menu_Pai, Item_Anterior, Titulo, Nao_Exibir_Voltar)
        Desacoplar()
    End Sub

    ''' <summary>Docks an undocked screen, undocks a docked one.</summary>
    Public Sub Acoplar_Desacoplar()
        If Acoplado Then
            Desacoplar()
        Else
            Acoplar()
        End If
    End Sub

    ''' <summary>While True the screen is busy (saving, printing ...) and is not closed.</summary>
    Public Property Ocupado As Boolean

    ''' <summary>Closes the screen: takes it out of the work area or closes its window; not while it is Ocupado.</summary>
    Public Sub Fechar()
        If Ocupado Then Return
        If Acoplado AndAlso Menu_Pai IsNot Nothing Then
            Menu_Pai.Remover_Tela(Me)
        ElseIf _Janela_Host IsNot Nothing Then
            Dim Janela = _Janela_Host
            Janela.Fechar_Tela()
            If Menu_Pai IsNot Nothing Then Menu_Pai.Remover_Tela(Me)
        ElseIf Menu_Pai IsNot Nothing Then
            Menu_Pai.Remover_Tela(Me)
        Else
            Dim Janela = Window.GetWindow(Me)
            If Janela IsNot Nothing AndAlso Janela.Content Is Me Then Janela.Close()
        End If
        Acoplado = False
        RaiseEvent Concluiu_Fechar(Me, New RoutedEventArgs(Nothing, Me))
    End Sub

    ''' <summary>Closes the screen; Perguntar: as its header's close button does, so Antes_Fechar may cancel.</summary>
    Public Sub Fechar(Perguntar As Boolean)
        If Perguntar Then
            Solicitar_Fechamento()
        Else
            Fechar()
        End If
    End Sub

    ''' <summary>Asks the screen to close as its header's close button does: Antes_Fechar may cancel.</summary>
    Friend Sub Solicitar_Fechamento()
        Dim Cabecalho = Localiza_Cabecalho(Me)
        If Cabecalho IsNot Nothing Then
            Cabecalho.Fechar()
        Else
            Fechar()
        End If
    End Sub

    Private Shared Function Localiza_Cabecalho(Elemento As DependencyObject) As JaltaRioCabecalho
        For i = 0 To VisualTreeHelper.GetChildrenCount(Elemento) - 1
            Dim Filho = VisualTreeHelper.GetChild(Elemento, i)
            If TypeOf Filho Is JaltaRioCabecalho Then Return DirectCast(Filho, JaltaRioCabecalho)
            If TypeOf Filho Is JaltaRioTela_Acoplavel Then Continue For
            Dim Achado = Localiza_Cabecalho(Filho)
            If Achado IsNot Nothing Then Return Achado
        Next
        Return Nothing
    End Function

    Friend Sub Notificar_Acoplou()
        RaiseEvent Concluiu_Acoplar(Me, New RoutedEventArgs(Nothing, Me))
    End Sub

    Friend Sub Notificar_Desacoplou()
        RaiseEvent Concluiu_Desacoplar(Me, New RoutedEventArgs(Nothing, Me))
    End Sub

    Friend Sub Notificar_Ativou()
        RaiseEvent Ativou(Me, New ActivationEventArgs)
    End Sub

    Friend Sub Notificar_Desativou()
        RaiseEvent Desativou(Me, New DeactivationEventArgs)
    End Sub

#End Region

#Region "Loading and focus"

    ''' <summary>The outer grid of the screen (named Tela_Raiz in its XAML, else its content), where overlays go.</summary>
    Public ReadOnly Property Tela_Raiz As Grid
        Get
            Return If(TryCast(FindName("Tela_Raiz"), Grid), TryCast(Content, Grid))
        End Get
    End Property

    ''' <summary>The grid with the screen's own content (named Tela_Em_Si, else the first grid inside Tela_Raiz).</summary>
    Public ReadOnly Property Tela_Em_Si As Grid
        Get
            Dim Achado = TryCast(FindName("Tela_Em_Si"), Grid)
            If Achado IsNot Nothing Then Return Achado
            Dim Raiz = Tela_Raiz
            If Raiz Is Nothing Then Return Nothing
            Return If(Raiz.Children.OfType(Of Grid)().FirstOrDefault(), Raiz)
        End Get
    End Property

    ''' <summary>Runs each time the screen is loaded (opened, docked, undocked): puts the keyboard focus back where
    ''' the user left it, or on Foco, or on the first field. Screens extend it.</summary>
    Protected Overridable Sub Tela_Acoplavel_Loaded(sender As Object, e As RoutedEventArgs)
        Dispatcher.BeginInvoke(Sub()
                                   If IsKeyboardFocusWithin Then Return
                                   Dim Elemento = TryCast(_Ultimo_Foco, UIElement)
                                   If Elemento IsNot Nothing AndAlso Elemento.IsVisible AndAlso Elemento.IsEnabled AndAlso IsAncestorOf(Elemento) Then
                                       Elemento.Focus()
                                   ElseIf Foco IsNot Nothing Then
                                       Foco.Focus()
                                   Else
                                       MoveFocus(New TraversalRequest(FocusNavigationDirection.First))
                                   End If
                               End Sub, Threading.DispatcherPriority.Input)
    End Sub

    ''' <summary>Runs each time the screen is unloaded; once it is closed it forgets where the focus was. Screens extend it.</summary>
    Protected Overridable Sub Tela_Acoplavel_Unloaded(sender As Object, e As RoutedEventArgs)
        If Not Acoplado AndAlso _Janela_Host Is Nothing Then _Ultimo_Foco = Nothing
    End Sub

    ''' <summary>Runs when the user leaves the screen: remembers where the keyboard focus was.</summary>
    Protected Overridable Sub Tela_Desativou(sender As Object, e As Object)
        Dim Elemento = TryCast(Keyboard.FocusedElement, DependencyObject)
        If Elemento IsNot Nothing AndAlso IsAncestorOf(Elemento) Then _Ultimo_Foco = DirectCast(Elemento, IInputElement)
    End Sub

    ''' <summary>Whether the screen's filters may be filled; a screen turns it off while it is shown.</summary>
    Public Property Pode_Popular_Filtros As Boolean = True

    ''' <summary>Keeps the state of the screen's controller; the screens that keep one override it.</summary>
    Public Overridable Function Serializar() As Threading.Tasks.Task
        Return Threading.Tasks.Task.CompletedTask
    End Function

    ''' <summary>Minimises the window that shows the screen.</summary>
    Public Sub Minimizar()
        Dim Janela = Janela_Responsavel
        If Janela IsNot Nothing Then Janela.WindowState = WindowState.Minimized
    End Sub

    ''' <summary>Maximises the window that shows the screen, or restores it when maximised.</summary>
    Public Sub Maximizar_Restaurar()
        Dim Janela = Janela_Responsavel
        If Janela IsNot Nothing Then Janela.WindowState = If(Janela.WindowState = WindowState.Maximized, WindowState.Normal, WindowState.Maximized)
    End Sub

    Private Sub Tela_Loaded(sender As Object, e As RoutedEventArgs)
        If _Carregada Then Return
        _Carregada = True
        RaiseEvent Carregando()
        RaiseEvent Carregar_Tela()
    End Sub

    Private Sub Tela_PreviewGotKeyboardFocus(sender As Object, e As KeyboardFocusChangedEventArgs)
        _Ultimo_Foco = e.NewFocus
    End Sub

    ''' <summary>Runs when the screen is activated: gives the keyboard focus back to where the user left it.</summary>
    Protected Overridable Sub Tela_Ativou(sender As Object, e As Object)
        Dim Elemento = TryCast(_Ultimo_Foco, UIElement)
        If Elemento IsNot Nothing AndAlso Elemento.IsVisible AndAlso Elemento.IsEnabled Then
            Elemento.Focus()
        ElseIf Foco IsNot Nothing Then
            Foco.Focus()
        End If
    End Sub

#End Region

#Region "Messages"

    ''' <summary>Shows the error that stopped an action of the screen, over the window that shows it.</summary>
    Public Sub MostrarErro(Erro As Exception)
        If Erro Is Nothing Then Return
        Mostrar_Aviso(Erro.Message, "Atenção", MessageBoxImage.Error, Nothing)
    End Sub

#End Region

#Region "Connection"

    ''' <summary>
    ''' Before a screen reads or writes data: when the program reaches the database over the internet and the branch
    ''' asks for the check (its Verificar_Conexao_Internet), opens the main connection; while it cannot be opened the
    ''' user is told and may try again. Declining stops the action with the error of the connection.
    ''' </summary>
    Public Async Function Verificar_Conexao_Async() As Task
        If Not S9_Ambiente.Ambiente.Sistema.Instancia.Rodando_Via_Internet Then Return
        Dim Filial As Object = S9_Ambiente.Ambiente.Filial_Atual.Instancia
        If Filial Is Nothing OrElse Not CBool(Filial.Verificar_Conexao_Internet) Then Return
        Do
            Dim Erro As Exception = Nothing
            Try
                Using Conexao As New System.Data.SqlClient.SqlConnection(S9_Ambiente.Ambiente.Banco_Dados.Conexao_Shop9)
                    Await Conexao.OpenAsync()
                End Using
                Return
            Catch ex As Exception When TypeOf ex Is System.Data.Common.DbException OrElse TypeOf ex Is InvalidOperationException
                Erro = ex
            End Try
            Dim Texto = "Não foi possível conectar ao banco de dados (" & Erro.Message & ")." & vbCrLf & "Tentar novamente?"
            Dim Janela = Janela_Responsavel
            Dim Resposta = If(Janela Is Nothing,
                              MessageBox.Show(Texto, "Atenção", MessageBoxButton.YesNo, MessageBoxImage.Warning),
                              MessageBox.Show(Janela, Texto, "Atenção", MessageBoxButton.YesNo, MessageBoxImage.Warning))
            If Resposta <> MessageBoxResult.Yes Then Throw Erro
        Loop
    End Function

#End Region

End Class
