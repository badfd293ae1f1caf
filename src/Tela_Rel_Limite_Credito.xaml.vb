' Code-behind for a credit-limit report screen whose bindings all point at Controlador, set as
' DataContext in the constructor. Printing starts from the button or Ctrl+P, and Escape closes the
' screen. Two lookups, one for clients and one for client classes, open panels inside Tela_Raiz.
' The screen is animated up to each panel's size before it appears and back down to Tela_Raiz's
' minimum size when it closes. A client picked in the search has its Ordem stored in
' Controlador.Detalhe_Cliente.Valor_Salvar.
Imports System.Data.Entity
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Classe_Dados
Imports S9_Classes
Imports JaltaRioControls
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Impressao
Imports S9_Utilitarios_Dados
Imports S9_Funcoes
Imports GrapeCity.ActiveReports.Drawing
Imports GrapeCity.ActiveReports.Rendering.Adapters


Public Class Tela_Rel_Limite_Credito
#Region "Propriedades"
    Public WithEvents Controlador As New Classe_Cli_For_Limite_Credito_Relatorio
    ''' <summary>
    ''' Declared WithEvents, so assigning a new instance on each lupa click moves the
    ''' Terminou_Pesquisa handler onto that instance.
    ''' </summary>
    Private WithEvents _Pesquisa_Cliente As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)
    ''' <summary>
    ''' Duration passed to every Animar_Altura, Animar_Largura and Exibir call here, so growing and
    ''' shrinking take the same time.
    ''' </summary>
    Dim Tempo As Decimal = 100

    Public Sub New()
        InitializeComponent()
        Me.DataContext = Controlador
    End Sub

#End Region
#Region "Métodos"

    ''' <summary>
    ''' Async Sub, so the click handler and the Ctrl+P shortcut return before printing finishes and
    ''' cannot await it.
    ''' </summary>
    Private Async Sub Imprimir()
        Await Imprimir_Relatorio(Me, S9_Impressao.Modulo_Impressao.Salvar_Relatorio)
    End Sub

    Private Sub btnImprimir_Click(sender As Object, e As RoutedEventArgs) Handles btnImprimir.Click
        Imprimir()
    End Sub

#End Region
#Region "Atalhos"

    Private Sub Tela_Rel_Limite_Credito_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Every key is marked handled first and released again where it is not used, so only
        ' Ctrl+P and Escape are consumed. A plain P still reaches text fields.
        e.Handled = True

        Dim Ctrl_Pressionado As Boolean = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control

        Select Case e.Key

            Case Key.P
                If Ctrl_Pressionado = True Then
                    ' The shortcut checks the button's enabled state, so it cannot print when the
                    ' button itself could not be clicked. The key stays handled either way.
                    If btnImprimir.IsEnabled = True Then
                        Imprimir()
                    End If
                Else
                    e.Handled = False
                End If

            Case Key.Escape
                Me.Botoes_Controle_Tela.Fechar()

            Case Else
                e.Handled = False

        End Select
    End Sub

#End Region
#Region "Eventos"

    Private Sub Tela_Rel_Limite_Credito_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' A Static local in an instance method keeps its value per instance across Loaded events,
        ' so focus moves to Classe only the first time the screen loads.
        Static _loadedFlag As Boolean = False

        If _loadedFlag = True Then
            Exit Sub
        End If
        _loadedFlag = True

        Me.Classe.Focus()

    End Sub

    Private Sub Botoes_Controle_Tela_PreviewMouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles Botoes_Controle_Tela.PreviewMouseDoubleClick

        ' Unless Acoplado is set, double-clicks on the control bar are swallowed in the preview
        ' phase before the bar sees them.
        If Not Acoplado Then
            e.Handled = True
            Exit Sub
        End If

        e.Handled = False
    End Sub

    Private Sub Cliente_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Cliente.Clicou_Lupa

        Dim Pesquisar As New CustomerSupplierSearchFilterView
        Pesquisar.B_Gravar.Visibility = Visibility.Hidden
        Pesquisar.B_Limpar.Visibility = Visibility.Hidden

        ' A fresh search panel is built on every click, so filter settings from an earlier search
        ' do not carry over.
        _Pesquisa_Cliente = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)("Clientes - Busca", {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"}, "", "", "Nome", Pesquisar, Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, Ambiente.Versao_Shop.Multi_Empresa, New Classe_Cli_For(False, False), Nothing, Nothing, "", Nothing)
        AddHandler _Pesquisa_Cliente.Alterou_Template, AddressOf OnTemplateAlterado
        ' Photos are searched only in the Busca_Completa_CliFor layout. OnTemplateAlterado keeps
        ' this flag current when the user switches layout.
        _Pesquisa_Cliente.Controlador.Pesquisar_Fotos = _Pesquisa_Cliente.Layout_Inicial = "Busca_Completa_CliFor"
        With _Pesquisa_Cliente.Controlador.Controlador_Filtro
            ' The filter is reset and then narrowed to active clients only, with 3 records per
            ' page.
            .Limpar_Propriedades()
            .Tipo_Cliente = True
            .Tipo_Comissionado = False
            .Tipo_Outros = False
            .Tipo_Revendedor = False
            .Tipo_Fornecedor = False
            .Tipo_Funcionario = False
            .Todos_Ativo_Inativo = False
            .Ativo = True
            .Registros_Pagina = 3
        End With

        _Pesquisa_Cliente.MinHeight = 532
        _Pesquisa_Cliente.MinWidth = 908

        ' Captured in locals so the completion lambdas below use the same window and element when
        ' the animations finish.
        Dim JanelaResponsavel As Window = Me.Janela_Responsavel
        Dim Elemento As FrameworkElement = Me
        ' When hosted in JaltaRioJanela_Host, the height callback sets the window width and the
        ' width callback sets the window height. The window ends at the panel's minimum size
        ' whichever callback finishes first.
        Animar_Altura(Elemento, Elemento.ActualHeight, _Pesquisa_Cliente.MinHeight, Nothing, Tempo, Nothing,
                      Sub()
                          Elemento.Height = _Pesquisa_Cliente.MinHeight
                          If TypeOf JanelaResponsavel Is JaltaRioJanela_Host Then
                              JanelaResponsavel.Width = _Pesquisa_Cliente.MinWidth
                          End If
                      End Sub, False)
        Animar_Largura(Elemento, Elemento.ActualWidth, _Pesquisa_Cliente.MinWidth, Nothing, Tempo, Nothing,
                       Sub()
                           ' The panel is opened only once the width animation completes. It is
                           ' set invisible first and then shown through Exibir using the same
                           ' Tempo.
                           _Pesquisa_Cliente.Opacity = 0
                           _Pesquisa_Cliente.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, Cbo_Ordenacao, Cliente.Text, New Thickness(30, 25, 30, 25), Cliente, False, True, True, True, True)
                           _Pesquisa_Cliente.Exibir(Tempo, 0, Nothing, True)
                           Elemento.Width = _Pesquisa_Cliente.MinWidth
                           If TypeOf JanelaResponsavel Is JaltaRioJanela_Host Then
                               JanelaResponsavel.Height = _Pesquisa_Cliente.MinHeight
                           End If
                       End Sub, False)


    End Sub

    Private Sub OnTemplateAlterado(send As Object, Nome_Template As String)
        ' Exact string match: any other template name turns photo searching off.
        _Pesquisa_Cliente.Controlador.Pesquisar_Fotos = Nome_Template = "Busca_Completa_CliFor"
    End Sub

    Private Sub Classe_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Classe.Clicou_Lupa

        ' Selecionar places the class lookup panel inside Tela_Raiz, and Tratar_Tamanho_Tela then
        ' finds that panel there to resize the screen around it.
        Controlador.Detalhe_Classe_Cliente.Selecionar(Me.Tela_Raiz, Me.Tela_Em_Si, "Classes de Clientes e Fornecedores - Busca", Cliente, Nothing, Me.Classe.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(15), Me.Classe, False, False, Nothing, Nothing, 0, True, True, True, "")
        Me.Tratar_Tamanho_Tela(Controlador.Detalhe_Classe_Cliente)

    End Sub

    Private Sub _Pesquisa_Cliente_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Cli_For_Movimento) Handles _Pesquisa_Cliente.Terminou_Pesquisa

        Dim janela As Window = Janela_Responsavel
        Dim Elemento As FrameworkElement = Me
        ' The shrink runs whether the search was cancelled or not, so the screen always returns to
        ' Tela_Raiz's minimum size.
        Animar_Altura(Elemento, Elemento.ActualHeight, Tela_Raiz.MinHeight, Nothing, Tempo, Nothing,
                      Sub()
                          Elemento.Height = Tela_Raiz.MinHeight
                      End Sub, True)
        Animar_Largura(Elemento, Elemento.ActualWidth, Tela_Raiz.MinWidth, Nothing, Tempo, Nothing,
                       Sub()
                           Elemento.Width = Tela_Raiz.MinWidth
                       End Sub, True)

        ' On cancel or an empty selection, Valor_Salvar keeps whatever it held before.
        If Cancelado = True Or Entidade_Selecionada Is Nothing Then
            Exit Sub
        End If
        ' The selected entity is treated as a Cli_For, and only its Ordem is stored.
        Controlador.Detalhe_Cliente.Valor_Salvar = CType(Entidade_Selecionada, Cli_For).Ordem

    End Sub
#End Region
#Region "Funções"

    Private Sub Tratar_Tamanho_Tela(Of T As {New, JaltaRio_Classe_Dados.BindableBase})(Detalhe As Detalhes_Sub_Tabela(Of T))

        ' Matches on the exact runtime type Tela_Busca_Basicos(Of T, T), so subclasses are not
        ' found. The first match wins. When none is present, no handlers are attached and nothing
        ' resizes.
        Dim Tela As Tela_Busca_Basicos(Of T, T) = Tela_Raiz.Children.Cast(Of UIElement).Select(Function(telas) telas).Where(Function(telas) telas.GetType Is GetType(Tela_Busca_Basicos(Of T, T))).Select(Function(telas) telas).FirstOrDefault
        If Tela IsNot Nothing Then

            Dim Janela As Window = Janela_Responsavel
            Dim Elemento As FrameworkElement = Me

            ' Target size is 392 by 508 plus the panel's own padding. For example, a padding of 15
            ' on every side gives 392 + 30 = 422 high and 508 + 30 = 538 wide.
            Dim AlturaInicial As Decimal = 392 + (Tela.Padding.Top + Tela.Padding.Bottom)
            Dim LarguraInicial As Decimal = 508 + (Tela.Padding.Right + Tela.Padding.Left)

            ' On unload the screen shrinks back to Tela_Raiz's minimum. Width is animated only
            ' inside JaltaRioJanela_Host, unlike the client search, which always animates it.
            AddHandler Tela.Unloaded, Async Sub()

                                          ' The animation starts from ActualHeight as read after
                                          ' this 100 ms wait, not as it was when the event fired.
                                          Await Task.Delay(100)
                                          Animar_Altura(Elemento, Elemento.ActualHeight, Tela_Raiz.MinHeight, Nothing, Tempo, Nothing,
                                                        Sub()
                                                            Elemento.Height = Tela_Raiz.MinHeight
                                                        End Sub, True)

                                          If TypeOf Janela Is JaltaRioJanela_Host Then
                                              Animar_Largura(Elemento, Elemento.ActualWidth, Tela_Raiz.MinWidth, Nothing, Tempo, Nothing,
                                                             Sub()
                                                                 Elemento.Width = Tela_Raiz.MinWidth
                                                             End Sub, True)
                                          End If

                                      End Sub

            ' On load the screen grows to the padded target size. As in the client search, the
            ' height callback sets the window width and the width callback sets the window height.
            AddHandler Tela.Loaded, Async Sub()

                                        Await Task.Delay(100)
                                        Animar_Altura(Elemento, Elemento.ActualHeight, AlturaInicial, Nothing, Tempo, Nothing,
                                                      Sub()
                                                          Elemento.Height = AlturaInicial
                                                          If TypeOf Janela Is JaltaRioJanela_Host Then
                                                              Janela.Width = LarguraInicial
                                                          End If
                                                      End Sub, False)

                                        If TypeOf Janela Is JaltaRioJanela_Host Then
                                            Animar_Largura(Elemento, Elemento.ActualWidth, LarguraInicial, Nothing, Tempo, Nothing,
                                                           Sub()
                                                               Elemento.Width = LarguraInicial
                                                               If TypeOf Janela Is JaltaRioJanela_Host Then
                                                                   Janela.Height = AlturaInicial
                                                               End If
                                                           End Sub, False)
                                        End If

                                    End Sub

        End If

    End Sub

#End Region
End Class
