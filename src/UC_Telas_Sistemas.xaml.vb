' Shows a parent search screen's log records as a paged list and opens a detail panel for a
' clicked entry. Configurar must run first: it stores the parent screen, and setting DataContext
' makes the Controlador property fetch the parent's log controller, which every other member then
' uses. Page changes and searches run the controller call on a thread-pool thread and then refresh
' the pager on the UI thread. F1 opens help for the screen given by Tela_Enum.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports System.Windows.Threading
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Ambiente
Imports JaltaRio_Funcoes.Modulo_Visibilidade
Imports JaltaRio_Funcoes.Arvore_Visual
Imports JaltaRioControls
Imports S9_Funcoes.Modulo_Animacoes
Imports S9_Funcoes.Animacoes
Imports S9_Funcoes
Imports S9_Utilitarios_Dados
Imports S9_Utilitarios_Dados.Funcoes_Util_Dados

Public Class UC_Telas_Sistemas
    Inherits UserControl
    ''' <summary>
    ''' Used both as the help topic for F1 and as the origin screen recorded by Grava_Log.
    ''' </summary>
    Public Property Tela_Enum As Enumerador.Tela_Origem_Logs = Enumerador.Tela_Origem_Logs.TODOS_GERAL
    Private _Tela_Pai As CountSearchScreen
    Private WithEvents _Controlador As Classe_Log
    Private _Espera_Circular As Espera_Circular = New Espera_Circular
    Private _Quantidade_Registros_Originais As Long = 0
    Private _Inicializado As Boolean = False

    '--------------------------------------------------------------------------------------------------------------'
    '----------------------------------------------PROPRIEDADES--------------------------------------------------'
    Public ReadOnly Property Controlador() As Classe_Log
        Get
            ' Fetched lazily from the parent, so Tela_Pai must already be set by Configurar, or
            ' this line throws a NullReferenceException.
            If _Controlador Is Nothing Then
                _Controlador = Tela_Pai.Controlador.Controlador_Log
            End If
            Return _Controlador
        End Get
    End Property

    Public ReadOnly Property Tela_Pai() As CountSearchScreen
        Get
            Return _Tela_Pai
        End Get
    End Property

#Region "Incializar"
    Public Sub Configurar(ByVal Tela_Pai As CountSearchScreen)
        _Tela_Pai = Tela_Pai

        ' Reading Controlador here triggers the lazy fetch, and the XAML bindings then resolve
        ' against the log controller.
        Me.DataContext = Controlador
    End Sub

    Public Property Inicializado() As Boolean
        Get
            Return _Inicializado
        End Get
        Set(ByVal value As Boolean)
            _Inicializado = value
        End Set
    End Property

#End Region

#Region "Paginas"

    Public Sub Atualiza_Paginas()
        ' An empty list leaves the label and buttons in their previous state. Lista must not be
        ' Nothing here, because only the Loaded handler checks for that.
        If Controlador.Lista.Count > 0 Then

            L_Num_Pagina.Text = "Página " & Controlador.Pagina_Atual
            Botao_Volta_Pagina.IsEnabled = Controlador.Pagina_Atual > 1
            Botao_Avanca_Pagina.IsEnabled = Not Controlador.Ultima_Pagina
            Botao_Volta_Pagina.IsEnabled = Controlador.Pagina_Atual > 1

            ' For example, on page 1 when Ultima_Pagina is True, both buttons are disabled and the
            ' pager is collapsed. On page 2 the back button is enabled, so the pager is shown.
            If Botao_Volta_Pagina.IsEnabled Or Botao_Avanca_Pagina.IsEnabled Then
                SetVisibilidade_Atual(StackPanel_Botoes_Paginas, Visibility.Visible)
            Else
                SetVisibilidade_Atual(StackPanel_Botoes_Paginas, Visibility.Collapsed)
            End If

            If Botao_Volta_Pagina.IsEnabled Or Botao_Avanca_Pagina.IsEnabled Then
                L_Num_Pagina.Visibility = Visibility.Visible
                Botao_Volta_Pagina.Visibility = Visibility.Visible
                Botao_Avanca_Pagina.Visibility = Visibility.Visible
            Else
                L_Num_Pagina.Visibility = Visibility.Hidden
                Botao_Volta_Pagina.Visibility = Visibility.Hidden
                Botao_Avanca_Pagina.Visibility = Visibility.Hidden
            End If
        End If
    End Sub

#End Region

    Private Sub UC_Telas_Sistemas_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' The key is marked handled up front and unmarked only for keys that are not F1, so F1
        ' stops routing here.
        e.Handled = True
        Select Case e.Key
            Case Key.F1
                Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)

            Case Else
                e.Handled = False

        End Select
    End Sub

    Private Sub Tela_Grade_Avisos(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Me.Loaded
        ' A Static local in an instance method is kept per instance across calls. Loaded can fire
        ' again when the control re-enters the tree, so this keeps the click handler from being
        ' added twice.
        Static _handlersWired As Boolean = False
        If _handlersWired Then Exit Sub
        _handlersWired = True

        ' Registering at the ListBox catches clicks that bubble up from any button inside the item
        ' templates.
        ListBox_Sistema.AddHandler(ButtonBase.ClickEvent, New RoutedEventHandler(AddressOf Button_ListBox_Click))

        If Controlador.Lista Is Nothing = False Then
            If Controlador.Lista.Count > 0 Then
                Atualiza_Paginas()
            End If
        End If
    End Sub

    Private Sub Button_ListBox_Click(sender As Object, e As RoutedEventArgs)
        ' Walks up from the clicked element to its list item, and clicks that are not inside an
        ' item stop here.
        Dim Item_Lista = Localiza_Visual_Parent(Of JaltaRioControls.JaltaRioListBoxItem)(CType(e.OriginalSource, UIElement))
        If Item_Lista Is Nothing Then Exit Sub
        Dim Item As Log_Geral = Item_Lista.DataContext
        If Item Is Nothing Then Exit Sub

        ' The list box is passed so that focus returns to it when the detail panel closes.
        Dim Tela_Detalhe As UC_Telas_Sistemas_Detalhe = New UC_Telas_Sistemas_Detalhe(Item, ListBox_Sistema)

        Exibir_Tela(Tela_Detalhe, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
    End Sub

    Private Sub Botao_Avanca_Pagina_Click() Handles Botao_Avanca_Pagina.Click
        Proxima_Pagina()
    End Sub

    Private Sub Botao_Volta_Pagina_Click() Handles Botao_Volta_Pagina.Click
        Pagina_Anterior()
    End Sub

    Private Async Sub Proxima_Pagina()

        ' After the Await, execution resumes on the UI thread, so the pager controls can be
        ' updated safely.
        Await Task.Run(Sub() Controlador.Proxima_Pagina(False))

        Atualiza_Paginas()
        Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
    End Sub

    Private Async Sub Pagina_Anterior()

        Await Task.Run(Sub() Controlador.Pagina_Anterior())

        Atualiza_Paginas()
        Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
    End Sub

    Public Async Sub Atualizar_Grid()
        ' Reruns the controller's search in the background, then refreshes the pager like the page
        ' buttons do.
        Await Task.Run(Sub() Controlador.Pesquisar(12, True))

        Atualiza_Paginas()
        Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
    End Sub

    Public Sub Grava_Log(ByVal Descricao As String, ByVal Tipo As Funcoes_Util_Dados.Tipo_Log, Optional ByVal Buscados As String = "")
        Funcoes_Util_Dados.Gravar_Log(Funcoes_Util_Dados.Modulo_Log.TODOS_GERAL, Me.Tela_Enum, Tipo, Funcoes_Util_Dados.Nivel_Log.OPERACOES_COM_SUCESSO, Descricao, 0, 0, Buscados, Ambiente.Filial_Atual.Instancia.Ordem, 0, False)
    End Sub

End Class
