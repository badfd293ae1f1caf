' A user control that lists to-do items and lets a row's button open an editable to-do search
' screen docked into the parent menu. Configurar must run first: it stores the parent screen, and
' the Controlador property reads that parent's chain to find the to-do controller that becomes the
' DataContext. When the control loads, one routed handler on the list receives every button click
' from its rows. That handler checks the user's security and then builds the search screen,
' setting its layout for the chosen template. F1 opens help, and Atualizar_Grid asks the
' controller to fetch items again.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Funcoes
Imports S9_Ambiente
Imports S9_Utilitarios_Dados
Imports S9_Classe_Dados
Imports System.Windows.Threading
Imports S9_Classes

Public Class UC_A_Fazer_Hoje

#Region "Propriedades"

    ''' <summary>
    ''' Identifies this screen to the help lookup and to the log writer; it defaults to the main
    ''' screen value.
    ''' </summary>
    Public Property Tela_Enum As Enumerador.Tela_Origem_Logs = Enumerador.Tela_Origem_Logs.Tela_Principal

    Private _Tela_Pai As UC_Telas_Escritorio
    Public ReadOnly Property Tela_Pai() As UC_Telas_Escritorio
        Get
            Return _Tela_Pai
        End Get
    End Property

    ''' <summary>
    ''' WithEvents lets handlers in this class subscribe to the controller's events.
    ''' </summary>
    Private WithEvents _Controlador As Classe_Aviso_A_Fazer
    Public ReadOnly Property Controlador As Classe_Aviso_A_Fazer
        Get

            ' The controller is resolved lazily on first read and then cached, so _Tela_Pai must
            ' already be set or the chain lookup fails.
            If _Controlador Is Nothing Then

                _Controlador = Tela_Pai.Tela_Pai.Controlador.Controlador_Aviso_A_Fazer

            End If

            Return _Controlador

        End Get
    End Property

#End Region

#Region "Variaveis"

    Private _Espera_Circular As New Espera_Circular
    Private _Quantidade_Registros_Originais As Int64 = 0
    Private _Inicializado As Boolean = False

#End Region

#Region "Funções"


    Public Sub Configurar(Tela_Pai As UC_Telas_Escritorio)

        _Tela_Pai = Tela_Pai

        ' Must follow the assignment above, because reading Controlador walks the parent chain
        ' that was just stored.
        Me.DataContext = Controlador

    End Sub

#End Region

#Region "Sub-Rotinas"


    Private Sub UC_A_Fazer_Hoje_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown

        ' Marks the key handled up front and clears the flag for any key other than F1, so only F1
        ' stops propagating.
        e.Handled = True

        Select Case e.Key


            Case (Key.F1)

                Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)

            Case Else

                e.Handled = False


        End Select

    End Sub

    Private Sub Tela_Grade_Avisos(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' A Static local in an instance method keeps its value per instance, so a Loaded event
        ' that fires again when the control re-enters the visual tree does not attach a second
        ' click handler.
        Static _handlersAttached As Boolean = False

        If _handlersAttached Then Exit Sub

        _handlersAttached = True

        ' One handler on the ListBox catches ButtonBase clicks bubbling up from any row template,
        ' so individual buttons need no wiring of their own.
        Me.ListBox_A_Fazer.AddHandler(Primitives.ButtonBase.ClickEvent, New RoutedEventHandler(AddressOf Button_ListBox_Click))

    End Sub
    Private Sub Button_ListBox_Click(sender As Object, e As RoutedEventArgs)

        ' Clicks from other ButtonBase types, such as toggle buttons and check boxes, are ignored.
        If Not TypeOf e.OriginalSource Is Button Then Exit Sub

        ' The containing list item's DataContext is the clicked row (the notice lists A_Fazer rows).
        Dim _View_A_Fazer As A_Fazer = CType(JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of JaltaRioControls.JaltaRioListBoxItem)(e.OriginalSource, Nothing), FrameworkElement).DataContext

        ' Stops when the enclosing list item carries no row.
        If _View_A_Fazer Is Nothing Then Exit Sub

        ' Stops silently when the current user's security check for the "A_Fazer" resource fails,
        ' so no search screen is created.
        If Not S9_Funcoes.Seguranca.Classe_Segurancas.Consultar_Seguranca(Ambiente.Usuario_Atual.Instancia.Ordem, "A_Fazer", , Tela_Pai.Tela_Pai.Menu_Pai) Then Exit Sub

        Dim Search As New Tela_Busca_Simples(Of S9DbContext, A_Fazer, A_Fazer_Pesquisa_Detalhe, Classe_A_Fazer, ControleEdicaoLocal)("A Fazer - Busca", {"Busca_Simples_A_Fazer", "Busca_Completa_A_Fazer"}, "Estilo_Expander_Busca_Escritorio", "Estilo_Borda_Externa_Escritorio", "Titulo", New Tela_A_Fazer_Busca_Filtro())

        ' The screen can open with the full template already selected, so the wrap-panel setup is
        ' applied here as well as in the template-change handler below.
        If Search.Templates.SelectedItem IsNot Nothing AndAlso CType(Search.Templates.SelectedItem, Template_Busca).Nome_Template = "Busca_Completa_A_Fazer" Then

            Dim Template_ItemsPanel_WrapPanel As ItemsPanelTemplate = Search.FindResource("ItemsPanel_WrapPanel")
            If Template_ItemsPanel_WrapPanel IsNot Nothing Then
                Search.ListBox_Busca.ItemsPanel = Template_ItemsPanel_WrapPanel
            End If

            ' Starts the editable list only when nothing is bound, so an existing source is not
            ' replaced.
            If Search.ListBox_Busca.ItemsSource Is Nothing Then

                Search.Controlador.Inicia_Lista_Editavel()

            End If

            Search.Usar_Wrap_Panel = True

        End If

        ' Keeps the list layout in step with the template the user picks: the full template uses a
        ' wrap panel, and every other template uses a stack panel.
        AddHandler Search.Alterou_Template, Sub(send As Object, Nome_Template As String)

                                                If Nome_Template = "Busca_Completa_A_Fazer" Then

                                                    Search.Buscar.Reseta_7_Segundos()

                                                    Dim Template_ItemsPanel_WrapPanel As ItemsPanelTemplate = Search.FindResource("ItemsPanel_WrapPanel")
                                                    If Template_ItemsPanel_WrapPanel IsNot Nothing Then
                                                        Search.ListBox_Busca.ItemsPanel = Template_ItemsPanel_WrapPanel
                                                    End If

                                                    If Search.ListBox_Busca.ItemsSource Is Nothing Then

                                                        Search.Controlador.Inicia_Lista_Editavel()

                                                    End If

                                                    Search.Usar_Wrap_Panel = True

                                                    ' Refreshes the default view so the items are laid
                                                    ' out again under the new panel.
                                                    System.Windows.Data.CollectionViewSource.GetDefaultView(Search.ListBox_Busca.ItemsSource).Refresh()

                                                Else

                                                    Dim Template_ItemsPanel_Stack As ItemsPanelTemplate = Search.FindResource("ItemsPanel_Stack")
                                                    ' If the stack resource is not found, the current
                                                    ' panel is kept.
                                                    If Template_ItemsPanel_Stack Is Nothing Then
                                                        Exit Sub
                                                    End If
                                                    Search.ListBox_Busca.ItemsPanel = Template_ItemsPanel_Stack

                                                End If

                                            End Sub

        ' The editor is pointed at the clicked row's Ordem before the screen is configured and
        ' docked into the menu.
        Search.Tela_Edicao.Editar(_View_A_Fazer.Ordem)

        Search.Configurar(Tela_Pai.Tela_Pai.Menu_Pai, Tela_Pai.Tela_Pai.Menu_Pai.Escritorio, "A Fazer", False)

        Tela_Pai.Tela_Pai.Menu_Pai.Acoplar(Search)

    End Sub
    Public Async Sub Atualizar_Grid(Configuracoes_Funcionarios As Classe_Funcionarios_Configuracoes_Avisos)

        ' Requests items from the controller with a Paginacao built from 0 and waits for the call
        ' to finish before reading the settings.
        Dim Ret_Busca As Object = Await Controlador.Buscar_Itens(New Paginacao(0))

        ' When no employee settings are passed, the method stops after the fetch.
        If Configuracoes_Funcionarios Is Nothing Then Exit Sub

        Dim Altura As Integer = 15
        If Controlador IsNot Nothing Then

            Altura = (Configuracoes_Funcionarios.ALTURA_AVISO_A_FAZER + 1) * 7

            If Altura < 15 Then
                Altura = 15
            End If

        End If

    End Sub

    ''' <summary>
    ''' Writes a basic-level log entry under the screen module, tagged with this control's Tela_Enum
    ''' and the current branch's Ordem.
    ''' </summary>
    Public Sub Grava_Log(Descricao As String, Tipo As Funcoes_Util_Dados.Tipo_Log, Optional Buscados As String = "")

        Funcoes_Util_Dados.Gravar_Log(Funcoes_Util_Dados.Modulo_Log.Tela, Tela_Enum, Tipo, Funcoes_Util_Dados.Nivel_Log.Basico, Descricao, Buscados:=Buscados, Filial_Ordem:=Ambiente.Filial_Atual.Instancia.Ordem)

    End Sub

#End Region

End Class
