' Code-behind for a docked screen that exports SAT XML and binds to a Classe_SAT_Exportar_XML
' controller. The export button and F2 both go through the shared save control, so export only
' runs when saving is enabled. The Filial and Cliente lookups grow this screen, and a
' JaltaRioJanela_Host window, with animations while a search panel is open, then shrink it back to
' Tela_Raiz's minimum size. The client search panel is built on first use and reused later, and
' its result is written into the controller's Detalhe_Cli_For. A folder dialog sets the
' controller's output path.
Imports System.Windows
Imports System.Windows.Input
Imports JaltaRioControls
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports S9_Ambiente.Ambiente
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Utilitarios_Dados

Public Class Tela_SAT_Exportar_XML
    Inherits JaltaRioTela_Acoplavel

#Region "Variaveis"

    ''' <summary>
    ''' Declared WithEvents so that _Pesquisa_Cliente_Terminou_Pesquisa can use Handles on it. It
    ''' stays Nothing until the first Cliente lookup and is reused after that.
    ''' </summary>
    Private WithEvents _Pesquisa_Cli_For As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For, Classe_Cli_For, Tela_Cli_For)

    ''' <summary>
    ''' Holds the screen's data. It is the DataContext, so XAML bindings read and write its members,
    ''' and every handler in this class reaches it through this field.
    ''' </summary>
    Private _Controlador As Classe_SAT_Exportar_XML

#End Region

#Region "Inicialização"

#Region "Construtores"

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Created right after InitializeComponent so that the bindings and all later handlers have
        ' a controller from the start.
        Me._Controlador = New Classe_SAT_Exportar_XML

        Me.DataContext = Me._Controlador

    End Sub

#End Region

#End Region

#Region "Rotinas"

    ''' <summary>
    ''' Export has no logic of its own. It calls the shared save control's Salvar_Click, and only
    ''' while Salvar_Enabled is True, so whatever disables saving also blocks export here and
    ''' through F2.
    ''' </summary>
    Private Async Sub B_Exportar_Click() Handles B_Exportar.Click

        If Botoes_Controle_Tela.Salvar_Enabled Then
            Botoes_Controle_Tela.Salvar_Click()

        End If

    End Sub

    Private Sub Tela_SAT_Exportar_XML_Loaded(sender As Object, e As RoutedEventArgs) Handles MyClass.Loaded
        ' Moves keyboard focus to the first focusable element inside the screen, so key presses
        ' bubble up to Tela_KeyDown without the user clicking first.
        Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
    End Sub

#Region "Funcoes Padrao Tela"

#Region "Padrão"

    Private Sub Filial_Codigo_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Filial_Codigo.Clicou_Lupa

        ' Opens the Filial search through the controller's detail object, seeded with the current
        ' text of Filial_Codigo.
        Me._Controlador.Detalhe_Filial.Selecionar(Me.Tela_Raiz,
                                       Me.Tela_em_Si,
                                       "Filiais - Busca",
                                       Me.Filial_Codigo,
                                       Nothing,
                                       Me.Filial_Codigo.Text,
                                       Nothing,
                                       Nothing,
                                       Nothing,
                                       "",
                                       Nothing,
                                       Nothing,
                                       New Thickness,
                                       Me.Filial_Codigo,
                                       False,
                                       False,
                                       Estilo_Borda_Fundo_Modulos.Movimento,
                                       Nothing,
                                       0,
                                       True,
                                       True,
                                       True,
                                       "")

        ' Must run after Selecionar, because it looks for the search panel among Tela_Raiz's
        ' children. If no panel is found, the size is left unchanged.
        Me.Tratar_Tamanho_Tela(Of Filiais)(Me._Controlador.Detalhe_Filial)

    End Sub

    ''' <summary>
    ''' Finds the first child of Tela_Raiz whose type is exactly Tela_Busca_Basicos(Of T, T) and
    ''' attaches handlers that grow the screen when that panel loads and shrink it when it unloads.
    ''' A subclass of that panel type does not match the comparison.
    ''' </summary>
    Private Sub Tratar_Tamanho_Tela(Of T As {BindableBase, New})(Detalhe As Detalhes_Sub_Tabela(Of T))

        Dim Tela = DirectCast((From telas As UIElement In Me.Tela_Raiz.Children
                               Where telas.GetType = GetType(Tela_Busca_Basicos(Of T, T))
                               Select telas).FirstOrDefault, Tela_Busca_Basicos(Of T, T))

        If Tela IsNot Nothing Then

            Dim Janela As Window = Janela_Responsavel
            Dim Elemento As FrameworkElement = Me

            ' The target size is a fixed 392 x 508 plus the panel's padding. With a padding of 10
            ' on every side, the result is 412 high and 528 wide.
            Dim Altura As Decimal = CDec(392 + (Tela.Padding.Top + Tela.Padding.Bottom))
            Dim Largura As Decimal = CDec(508 + (Tela.Padding.Right + Tela.Padding.Left))

            ' On unload the screen animates back to Tela_Raiz's minimum height and width, the same
            ' sizes used after a client search.
            AddHandler Tela.Unloaded, Sub()
                                          Modulo_Animacoes.Animar_Altura(Elemento, CInt(Elemento.ActualHeight), CInt(Me.Tela_Raiz.MinHeight), Nothing, 100, 0,
                                                                         Sub()
                                                                             Elemento.Height = Me.Tela_Raiz.MinHeight
                                                                         End Sub, True)
                                          Modulo_Animacoes.Animar_Largura(Elemento, CInt(Elemento.ActualWidth), CInt(Me.Tela_Raiz.MinWidth), Nothing, 100, 0,
                                                                          Sub()
                                                                              Elemento.Width = Me.Tela_Raiz.MinWidth
                                                                          End Sub, True)
                                      End Sub

            ' When the lookup panel appears, the screen grows to fit it. The host window is
            ' resized only when it is a JaltaRioJanela_Host.
            AddHandler Tela.Loaded, Sub()
                                        Modulo_Animacoes.Animar_Altura(Elemento, CInt(Elemento.ActualHeight), CInt(Altura), Nothing, 100, 0,
                                                                       Sub()
                                                                           Elemento.Height = Altura
                                                                           ' The height callback sets the window width and the
                                                                           ' width callback sets the window height, so the host
                                                                           ' window has both new dimensions only after both
                                                                           ' animations have finished.
                                                                           If TypeOf Janela Is JaltaRioJanela_Host Then Janela.Width = Largura
                                                                       End Sub, False)
                                        Modulo_Animacoes.Animar_Largura(Elemento, CInt(Elemento.ActualWidth), CInt(Largura), Nothing, 100, 0,
                                                                        Sub()
                                                                            Elemento.Width = Largura
                                                                            If TypeOf Janela Is JaltaRioJanela_Host Then Janela.Height = Altura
                                                                        End Sub, False)
                                    End Sub

        End If

    End Sub

    ''' <summary>
    ''' Runs on every Cliente lookup click. The search panel is built once, then each call resizes
    ''' the screen and opens the panel, seeded with the current Cliente_Codigo text.
    ''' </summary>
    Private Sub Prepara_Fornecedor_Cliente() Handles Cliente_Codigo.Clicou_Lupa

        If Me._Pesquisa_Cli_For Is Nothing Then

            ' The three template names are the layouts the search can switch between. "Nome" and
            ' "Últimos Acessados" are passed as given.
            Me._Pesquisa_Cli_For = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For, Classe_Cli_For, Tela_Cli_For)("Cliente - Busca",
                                                                    {"Busca_Simples_CliFor",
                                                                     "Busca_Media_CliFor",
                                                                     "Busca_Completa_CliFor"},
                                                                    "Estilo_Expander_Busca_Movimento",
                                                                    "Estilo_Borda_Externa_Movimento",
                                                                    "Nome",
                                                                    New CustomerSupplierSearchFilterView,
                                                                    Nothing,
                                                                    Nothing,
                                                                    False,
                                                                    False,
                                                                    Nothing,
                                                                    "",
                                                                    "Últimos Acessados",
                                                                    Nothing,
                                                                    True,
                                                                    Nothing,
                                                                    False,
                                                                    Versao_Shop.Todas,
                                                                    New Classe_Cli_For(False, False),
                                                                    Nothing,
                                                                    Nothing,
                                                                    "",
                                                                    Nothing)

            ' Photo search is on only while the "Busca_Completa_CliFor" layout is active, and it
            ' is updated each time the user switches template.
            AddHandler Me._Pesquisa_Cli_For.Alterou_Template, Sub(send As Object, Nome_Template As String)
                                                                   Me._Pesquisa_Cli_For.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_CliFor")
                                                               End Sub

            ' Applies the same rule to the starting layout, because Alterou_Template does not
            ' cover the first layout shown.
            Me._Pesquisa_Cli_For.Controlador.Pesquisar_Fotos = (Me._Pesquisa_Cli_For.Layout_Inicial = "Busca_Completa_CliFor")

            Me._Pesquisa_Cli_For.MinHeight = Me.ActualHeight
            Me._Pesquisa_Cli_For.MinWidth = Me.ActualWidth

        End If

        ' These fixed minimums, 532 high and 908 wide, are set on every call and become the
        ' targets of the two animations below.
        Me._Pesquisa_Cli_For.MinHeight = 532

        Me._Pesquisa_Cli_For.MinWidth = 908

        Dim Janela As Window = Janela_Responsavel
        Dim Elemento As FrameworkElement = Me

        Modulo_Animacoes.Animar_Altura(Elemento, CInt(Elemento.ActualHeight), CInt(Me._Pesquisa_Cli_For.MinHeight), Nothing, 100, 0,
                                       Sub()
                                           Elemento.Height = Me._Pesquisa_Cli_For.MinHeight
                                           If TypeOf Janela Is JaltaRioJanela_Host Then Janela.Width = Me._Pesquisa_Cli_For.MinWidth
                                       End Sub, False)

        ' The panel is opened inside this width animation's completion callback, so it appears
        ' only after the screen has reached its new width.
        Modulo_Animacoes.Animar_Largura(Elemento, CInt(Elemento.ActualWidth), CInt(Me._Pesquisa_Cli_For.MinWidth), Nothing, 100, 0,
                                        Sub()
                                            ' Opacity is set to 0 before Abrir_Selecao and Exibir,
                                            ' so the panel starts invisible until Exibir shows it.
                                            Me._Pesquisa_Cli_For.Opacity = 0
                                            Me._Pesquisa_Cli_For.Abrir_Selecao(Me.Tela_Raiz,
                                                                               Me.Tela_em_Si,
                                                                               Me.Cliente_Codigo,
                                                                               Me.Cliente_Codigo.Text,
                                                                               New Thickness(30, 25, 30, 25),
                                                                               Me.Cliente_Codigo,
                                                                               False,
                                                                               Me.Botoes_Controle_Tela.Mostrar_Chanfro,
                                                                               True,
                                                                               True,
                                                                               True)
                                            Me._Pesquisa_Cli_For.Exibir(100, 0, Nothing, True)
                                            Elemento.Width = Me._Pesquisa_Cli_For.MinWidth
                                            If TypeOf Janela Is JaltaRioJanela_Host Then Janela.Height = Me._Pesquisa_Cli_For.MinHeight
                                        End Sub, False)

    End Sub

    ''' <summary>
    ''' The screen always shrinks back to Tela_Raiz's minimum size, whether the search was cancelled
    ''' or not. The controller is updated only when an entity came back and the search was not
    ''' cancelled.
    ''' </summary>
    Private Sub _Pesquisa_Cliente_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Cli_For) Handles _Pesquisa_Cli_For.Terminou_Pesquisa

        Dim Elemento As FrameworkElement = Me

        Modulo_Animacoes.Animar_Altura(Elemento, CInt(Elemento.ActualHeight), CInt(Me.Tela_Raiz.MinHeight), Nothing, 100, 0,
                                       Sub()
                                           Elemento.Height = Me.Tela_Raiz.MinHeight
                                       End Sub, True)
        Modulo_Animacoes.Animar_Largura(Elemento, CInt(Elemento.ActualWidth), CInt(Me.Tela_Raiz.MinWidth), Nothing, 100, 0,
                                        Sub()
                                            Elemento.Width = Me.Tela_Raiz.MinWidth
                                        End Sub, True)

        If Entidade_Selecionada IsNot Nothing Then

            If Cancelado Then Exit Sub

            ' Ordem is the value to save, Codigo is the key shown in the field and Nome is the
            ' detail text. All three come from the same selected Cli_For.
            Me._Controlador.Detalhe_Cli_For.Valor_Salvar = Entidade_Selecionada.Ordem
            Me._Controlador.Detalhe_Cli_For.Valor_Chave = Entidade_Selecionada.Codigo
            Me._Controlador.Detalhe_Cli_For.Valor_Detalhe = Entidade_Selecionada.Nome

        End If


    End Sub

#End Region

    Private Sub Tela_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' The key is marked handled up front and released again in Case Else, so only F2 and
        ' Escape are consumed. F2 is still consumed when the export button is disabled.
        e.Handled = True

        Select Case e.Key

            Case Key.F2

                If Me.B_Exportar.IsEnabled Then

                    Me.B_Exportar_Click()

                End If

            Case Key.Escape

                ' Escape closes the screen only while the control buttons are enabled, so closing
                ' is blocked in the same states as those buttons.
                If Me.Botoes_Controle_Tela.IsEnabled Then Me.Botoes_Controle_Tela.Fechar()

            Case Else
                ' Any other key is left unhandled, so the focused control and its parents can
                ' still process it.
                e.Handled = False

        End Select

    End Sub


    Private Sub B_Alterar_Caminho_Click(sender As Object, e As RoutedEventArgs) Handles B_Alterar_Caminho.Click

        ' Uses the Windows Forms folder dialog from within WPF to choose the export folder.
        Dim Popup As New System.Windows.Forms.FolderBrowserDialog

        ' Any result other than Cancel is accepted. An empty SelectedPath is still ignored, so the
        ' controller keeps its previous Caminho in that case.
        If Not Popup.ShowDialog = Windows.Forms.DialogResult.Cancel Then

            If Not Popup.SelectedPath = String.Empty Then Me._Controlador.Caminho = Popup.SelectedPath

        End If


    End Sub

#End Region

#End Region

End Class
