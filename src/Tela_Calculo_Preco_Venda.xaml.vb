' A WPF screen collects filters (product, supplier, class, subclass, group, family and up to three
' configurable search fields) into a calculation controller and then runs a selling-price
' recalculation on a background task behind a circular wait overlay. The controller is created
' lazily and set as the DataContext, so the XAML bindings and every handler in this class share
' one instance. Lookup buttons open selection screens inside this screen: it grows to the search's
' size with animations, shrinks back to the Tela_Raiz minimums afterwards, and the chosen entry is
' written into one of the controller's detail objects. When the controller raises
' Terminou_Calculo, the screen reports how many prices changed and writes the logs. F1, F2 and
' Escape open help, start the recalculation and close the screen.
Imports System.ComponentModel
Imports JaltaRioControls
Imports S9_Classe_Dados
Imports S9_Classe_Dados.Funcoes_S9_Utils
Imports S9_Classes
Imports S9_Ambiente
Imports S9_Funcoes
Imports S9_Funcoes.Tela_Fechamento_Popup
Imports S9_Funcoes.Modulo_Animacoes
Imports S9_Funcoes.Tela_Exibicao_Excecoes
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Funcoes.Seguranca.Classe_Segurancas
Imports S9_Classe_Dados.Util.Log

Partial Public Class Tela_Calculo_Preco_Venda_Simplificado
    Inherits JaltaRioTela_Acoplavel

    ''' <summary>
    ''' Identifies this screen in the entries written by Grava_Log and selects the help file that F1
    ''' opens.
    ''' </summary>
    Property Tela_Enum As Enumerador.Tela_Origem_Logs = Enumerador.Tela_Origem_Logs.Tabela_de_Preco_de_Venda

#Region "Propriedades"

#Region "Private"

    ''' <summary>
    ''' Local que aloca a pesquisa de produto/servico, assim só precisa ser aberta e aproveita inclusive as pesquisas realizadas anteriormente.
    ''' </summary>
    ''' <remarks>Tela_Busca_ProdServ</remarks>
    Private WithEvents _Pesquisa_Prod_Serv As Tela_Busca_ProdServ_Avancada

    ''' <summary>
    ''' Local que aloca as espera, ela somente é carregada no momento em que é demandado que ela seja carregada.
    ''' </summary>
    ''' <remarks>S9_Funcoes.Espera</remarks>
    Private _Espera_Circular As Espera_Circular

    ''' <summary>
    ''' Variável classe principal que contém os controles relativos a tela principal.
    ''' </summary>
    ''' <remarks>S9_Classes.Classe_Calculo_Preco_Venda_Simplificado</remarks>
    Private WithEvents _Controlador As Classe_Calculo_Preco_Venda_Simplificado

    ''' <summary>
    ''' Local que aloca a pesquisa de Cli_For, assim só precisa ser aberta e aproveita inclusive as pesquisas realizadas anteriormente.
    ''' </summary>
    ''' <remarks>Tela_Busca_Simples CliFor</remarks>
    Private WithEvents _Pesquisa_Fornecedor As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)

#End Region

#End Region

#Region "Construtores"

    ''' <summary>
    ''' The first read creates the controller. The constructor reads it to set the DataContext, so
    ''' the background task in Async_Remarcar_Click and the lookup handlers always find an instance
    ''' that already exists.
    ''' </summary>
    Public ReadOnly Property Controlador As Classe_Calculo_Preco_Venda_Simplificado
        Get
            If _Controlador Is Nothing Then
                _Controlador = New Classe_Calculo_Preco_Venda_Simplificado
            End If
            Return _Controlador
        End Get
    End Property

    Sub New()

        ' Esta chamada é requerida pelo designer.
        InitializeComponent()

        ' Adicione qualquer inicialização após a chamada InitializeComponent().

        Me.DataContext = Controlador

        ' The labels take the custom field names from the product configuration; the same names
        ' also build the titles of the three search dialogs below.
        Me.Pesquisa1.Text = Ambiente.Configuracao_Produto.PESQUISA_1
        Me.Pesquisa2.Text = Ambiente.Configuracao_Produto.PESQUISA_2
        Me.Pesquisa3.Text = Ambiente.Configuracao_Produto.PESQUISA_3

        ' Both blocks hide the three search field boxes: when none of the three custom fields is
        ' enabled, or when all three names are blank. Grid_Pesquisas stays, because it also
        ' holds B_Remarcar, the Recalcular button. And evaluates every operand, so all three
        ' names must be non-Nothing before Trim.
        If Ambiente.Configuracao_Produto.USAR_PESQUISA1 Or Ambiente.Configuracao_Produto.USAR_PESQUISA2 Or Ambiente.Configuracao_Produto.USAR_PESQUISA3 Then
            ' Visibility is decided for all three boxes together. For example, with USAR_PESQUISA1
            ' True and all three names blank or spaces, all three collapse. With any one name
            ' non-blank, all three stay visible, whatever the individual USAR flags are.
            If Ambiente.Configuracao_Produto.PESQUISA_1.Trim.Length = 0 And Ambiente.Configuracao_Produto.PESQUISA_2.Trim.Length = 0 And Ambiente.Configuracao_Produto.PESQUISA_3.Trim.Length = 0 Then
                Stack_Pesquisa1.Visibility = Visibility.Collapsed
                Stack_Pesquisa2.Visibility = Visibility.Collapsed
                Stack_Pesquisa3.Visibility = Visibility.Collapsed
            End If
        Else
            Stack_Pesquisa1.Visibility = Visibility.Collapsed
            Stack_Pesquisa2.Visibility = Visibility.Collapsed
            Stack_Pesquisa3.Visibility = Visibility.Collapsed
        End If

    End Sub

#End Region

#Region "Eventos"

    ''' <summary>
    ''' Shows the count in a message box posted through the Dispatcher, so it appears on the UI
    ''' thread even if the event comes from the task running Calcula_Preco_Venda. BeginInvoke does
    ''' not wait, so both log writes below happen before the user closes the box.
    ''' </summary>
    Private Sub _Controlador_Terminou_Calculo(Qtde As Long) Handles _Controlador.Terminou_Calculo

        Me.Dispatcher.BeginInvoke(Sub()
                                      Call MessageBox.Show("Foram alterados o preço de " & Qtde & " produto(s)", Janela_Responsavel.Title, MessageBoxButton.OK, MessageBoxImage.Information)
                                  End Sub)

        ' This log is written only when the current branch has Gravar_Log set. Grava_Log adds the
        ' origin and destination price table keys to the entry.
        If Ambiente.Filial_Atual.Instancia.Gravar_Log Then
            Call Grava_Log("Alterou  o preço de  " & Qtde & " produto(s)", S9_Utilitarios_Dados.Funcoes_Util_Dados.Tipo_Log.Alteracao)
        End If

        Dim DescricaoLog As String = "Calculou preços"

        ' A second log entry is written every time, through the Log module, under CADASTROS /
        ' PRECO_VENDA with the Consultou action.
        Call S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.[Enum].Modulo.CADASTROS, S9_Classe_Dados.Util.Log.[Enum].Telas.PRECO_VENDA, S9_Classe_Dados.Util.Log.[Enum].Acao_INTERMEDIARIO.Consultou, DescricaoLog)

    End Sub

#End Region

    ''' <summary>
    ''' Order of steps: permission check, re-entry guard, showing the wait overlay, then starting
    ''' the background calculation. F2 also enters here, so it passes through the same checks.
    ''' </summary>
    Private Sub B_Remarcar_Click() Handles B_Remarcar.Click

        ' The check uses the current user's key and the function name
        ' "Calcula_Preco_Venda_Simplificado" for an Alteracao. A False result stops the method
        ' before any overlay or work is started.
        If Not Consultar_Seguranca(Ambiente.Usuario_Atual.Instancia.Ordem, "Calcula_Preco_Venda_Simplificado", Tipo_Funcao.Alteracao, B_Remarcar) Then Exit Sub

        ' A non-Nothing overlay means a calculation is running; it is cleared at the end of
        ' Async_Remarcar_Click. A second click or F2 during a run is therefore ignored.
        If _Espera_Circular IsNot Nothing Then Exit Sub

        _Espera_Circular = New Espera_Circular

        Call S9_Funcoes.Modulo_Animacoes.Exibir_Tela(_Espera_Circular, Tela_Raiz, Tela_Em_Si)

        ' The Async Sub is not awaited. It returns to this handler at its first Await, so the UI
        ' thread stays free while the prices are recalculated.
        Async_Remarcar_Click()

    End Sub

    ''' <summary>
    ''' Marked DebuggerStepThrough, so the debugger steps over this method instead of into it.
    ''' </summary>
    <DebuggerStepThrough()>
    Private Async Sub Async_Remarcar_Click()

        Try
            ' Task.Run moves the calculation off the UI thread. An exception thrown inside it is
            ' rethrown at the Await and caught below after the method resumes on the UI context,
            ' so the error box can use Janela_Responsavel.
            Await Task.Run(Sub()

                               Call Controlador.Calcula_Preco_Venda()

                           End Sub)
        Catch ex As Exception
            Call MessageBox.Show(ex.Message, Janela_Responsavel.Title, MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

        ' Hiding and clearing the wait screen runs only after the calculation has returned or failed.
        Me.Dispatcher.BeginInvoke(Sub()
                                      Call S9_Funcoes.Modulo_Animacoes.Esconder_Tela(_Espera_Circular, Tela_Raiz, Tela_Em_Si)
                                      ' Clearing the field reopens the guard in B_Remarcar_Click,
                                      ' so the next click can start a new calculation.
                                      _Espera_Circular = Nothing
                                  End Sub)

    End Sub

#Region "Pesquisas"

    ''' <summary>
    ''' All lookups hand Selecionar the same argument pattern, varying only the title, the fifth
    ''' argument, the typed text used as the starting search and the field itself. Across the
    ''' lookups the fifth argument forms the chain Classe to SubClasse to Grupo to Familia to
    ''' Pesquisa1 to Pesquisa2 to Pesquisa3 to B_Remarcar.
    ''' </summary>
    Private Sub Busca_Classe_Clicou_Lupa(sender As Object, e As System.Windows.RoutedEventArgs) Handles Busca_Classe.Clicou_Lupa
        Controlador.Detalhe_Classe.Selecionar(Tela_Raiz, Tela_Em_Si, "Classes - Busca", Busca_SubClasse, Nothing, Busca_Classe.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness, Busca_Classe, False, False, Nothing, Nothing, 0, True, True, True, "")
    End Sub

    Private Sub Busca_Familia_Clicou_Lupa(sender As Object, e As System.Windows.RoutedEventArgs) Handles Busca_Familia.Clicou_Lupa
        Controlador.Detalhe_Familia.Selecionar(Tela_Raiz, Tela_Em_Si, "Famílias - Busca", Busca_Pesquisa1, Nothing, Busca_Familia.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness, Busca_Familia, False, False, Nothing, Nothing, 0, True, True, True, "")
    End Sub

    Private Sub Busca_Grupo_Clicou_Lupa(sender As Object, e As System.Windows.RoutedEventArgs) Handles Busca_Grupo.Clicou_Lupa
        Controlador.Detalhe_Grupo.Selecionar(Tela_Raiz, Tela_Em_Si, "Grupos - Busca", Busca_Familia, Nothing, Busca_Grupo.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness, Busca_Grupo, False, False, Nothing, Nothing, 0, True, True, True, "")
    End Sub

    Private Sub Busca_SubClasse_Clicou_Lupa(sender As Object, e As System.Windows.RoutedEventArgs) Handles Busca_SubClasse.Clicou_Lupa
        Controlador.Detalhe_SubClasse.Selecionar(Tela_Raiz, Tela_Em_Si, "Subclasses - Busca", Busca_Grupo, Nothing, Busca_SubClasse.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness, Busca_SubClasse, False, False, Nothing, Nothing, 0, True, True, True, "")
    End Sub

    Private Sub Busca_Pesquisa1_Clicou_Lupa(sender As Object, e As System.Windows.RoutedEventArgs) Handles Busca_Pesquisa1.Clicou_Lupa
        ' The title is built from the configured name; a field named "Cor", for example, gets the
        ' title "Cor - Busca".
        Controlador.Detalhe_Pesquisa1.Selecionar(Tela_Raiz, Tela_Em_Si, Ambiente.Configuracao_Produto.PESQUISA_1 & " - Busca", Busca_Pesquisa2, Nothing, Busca_Pesquisa1.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness, Busca_Pesquisa1, False, False, Nothing, Nothing, 0, True, True, True, "")
    End Sub

    Private Sub Busca_Pesquisa2_Clicou_Lupa(sender As Object, e As System.Windows.RoutedEventArgs) Handles Busca_Pesquisa2.Clicou_Lupa
        Controlador.Detalhe_Pesquisa2.Selecionar(Tela_Raiz, Tela_Em_Si, Ambiente.Configuracao_Produto.PESQUISA_2 & " - Busca", Busca_Pesquisa3, Nothing, Busca_Pesquisa2.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness, Busca_Pesquisa2, False, False, Nothing, Nothing, 0, True, True, True, "")
    End Sub

    Private Sub Busca_Pesquisa3_Clicou_Lupa(sender As Object, e As System.Windows.RoutedEventArgs) Handles Busca_Pesquisa3.Clicou_Lupa
        Controlador.Detalhe_Pesquisa3.Selecionar(Tela_Raiz, Tela_Em_Si, Ambiente.Configuracao_Produto.PESQUISA_3 & " - Busca", B_Remarcar, Nothing, Busca_Pesquisa3.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness, Busca_Pesquisa3, False, False, Nothing, Nothing, 0, True, True, True, "")
    End Sub

#Region "Fornecedor"

    ''' <summary>
    ''' A new supplier search is built on each click and replaces the earlier one. Because the field
    ''' is WithEvents, assigning it moves the Terminou_Pesquisa handler onto the new instance.
    ''' </summary>
    Private Sub Busca_Fornecedor_Clicou_Lupa(sender As Object, e As System.Windows.RoutedEventArgs) Handles Busca_Fornecedor.Clicou_Lupa

        _Pesquisa_Fornecedor = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)("Fornecedores - Busca", {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"}, "", "", "Nome", New CustomerSupplierSearchFilterView, Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, Ambiente.Versao_Shop.Todas, New Classe_Cli_For(False, False), Nothing, Nothing, "", Nothing)

        ' Photos are searched only while the complete template ("Busca_Completa_CliFor") is
        ' selected; switching to the simple or medium template turns them off.
        AddHandler _Pesquisa_Fornecedor.Alterou_Template, Sub(send As Object, Nome_Template As String)
                                                              _Pesquisa_Fornecedor.Controlador.Pesquisar_Fotos = Nome_Template = "Busca_Completa_CliFor"
                                                          End Sub

        ' Applies the same photo rule to the layout the search opens with.
        _Pesquisa_Fornecedor.Controlador.Pesquisar_Fotos = _Pesquisa_Fornecedor.Layout_Inicial = "Busca_Completa_CliFor"
        ' Restricts the results to suppliers: the supplier flag is set and the five other party
        ' types are cleared.
        With _Pesquisa_Fornecedor.Controlador.Controlador_Filtro
            .Tipo_Cliente = False
            .Tipo_Comissionado = False
            .Tipo_Fornecedor = True
            .Tipo_Funcionario = False
            .Tipo_Outros = False
            .Tipo_Revendedor = False
        End With

        Dim JanelaResponsavel As Window = Janela_Responsavel
        Dim Elemento As FrameworkElement = Me

        ' The screen grows to the search's minimum size. The host window is resized only when
        ' it is a JaltaRioJanela_Host.
        Call Animar_Altura(Elemento, CInt(Elemento.ActualHeight), CInt(_Pesquisa_Fornecedor.Altura_Minima), Nothing, 100, 0, Sub()
                                                                                                                                  Elemento.Height = _Pesquisa_Fornecedor.Altura_Minima
                                                                                                                                  If TypeOf JanelaResponsavel Is JaltaRioJanela_Host Then
                                                                                                                                      JanelaResponsavel.Width = _Pesquisa_Fornecedor.Largura_Minima
                                                                                                                                  End If
                                                                                                                              End Sub, False)

        ' The callback passed to Animar_Largura opens the search at opacity 0 and then fades it
        ' in. Busca_Pesquisa1 is passed as the next control, and the typed supplier text is the
        ' starting search.
        Call Animar_Largura(Elemento, CInt(Elemento.ActualWidth), CInt(_Pesquisa_Fornecedor.Largura_Minima), Nothing, 100, 0, Sub()
                                                                                                                                 _Pesquisa_Fornecedor.Opacity = 0
                                                                                                                                 _Pesquisa_Fornecedor.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, Busca_Pesquisa1, Busca_Fornecedor.Text, New Thickness, Busca_Fornecedor, False, False, True, True, True)
                                                                                                                                 Call JaltaRio_Funcoes.Extensoes_Opacidade.Exibir(_Pesquisa_Fornecedor, 100, 0, Nothing, True)
                                                                                                                                 Elemento.Width = _Pesquisa_Fornecedor.Largura_Minima
                                                                                                                                 If TypeOf JanelaResponsavel Is JaltaRioJanela_Host Then
                                                                                                                                     JanelaResponsavel.Height = _Pesquisa_Fornecedor.Altura_Minima
                                                                                                                                 End If
                                                                                                                             End Sub, False)

    End Sub

    ''' <summary>
    ''' The screen shrinks back to the Tela_Raiz minimums on cancel as well as on selection, because
    ''' both animations start before the cancellation test.
    ''' </summary>
    Private Sub _Pesquisa_Fornecedor_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Cli_For_Movimento) Handles _Pesquisa_Fornecedor.Terminou_Pesquisa

        Dim Janela_Host As Window = Janela_Responsavel
        Dim Elemento As FrameworkElement = Me

        Call Animar_Altura(Elemento, CInt(Elemento.ActualHeight), CInt(Tela_Raiz.MinHeight), Nothing, 100, 0, Sub()
                                                                                                                  Elemento.Height = Tela_Raiz.MinHeight
                                                                                                              End Sub, True)
        Call Animar_Largura(Elemento, CInt(Elemento.ActualWidth), CInt(Tela_Raiz.MinWidth), Nothing, 100, 0, Sub()
                                                                                                                Elemento.Width = Tela_Raiz.MinWidth
                                                                                                            End Sub, True)

        If Cancelado Or Entidade_Selecionada Is Nothing Then Exit Sub

        ' The selected movement row is cast to Cli_For, and its Ordem key becomes the value the
        ' supplier detail saves.
        Controlador.Detalhe_Fornecedor.Valor_Salvar = CType(Entidade_Selecionada, Cli_For).Ordem

    End Sub

#End Region

#End Region

#Region "Tratamento de teclas"

    ''' <summary>
    ''' e.Handled is set True first and put back to False in Case Else, so keys not listed here keep
    ''' routing to other handlers.
    ''' </summary>
    Private Sub Tela_Calculo_Preco_Venda_Simplificado_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        '// Atalhos de teclado do formularios
        '// F1 - Ajuda
        '// F2 - Acionar botao Remarcar
        '// ESC - Fechar

        e.Handled = True

        Select Case e.Key
            Case Key.F1
                Call S9_Utilitarios_Dados.Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)
            Case Key.F2
                ' F2 respects a disabled button. B_Remarcar_Click still runs its own permission
                ' check and re-entry guard.
                If B_Remarcar.IsEnabled Then
                    Call B_Remarcar.Focus()
                    Call B_Remarcar_Click()
                End If
            Case Key.Escape
                Call Fechar(False)
            Case Else
                e.Handled = False
        End Select

    End Sub

#End Region

#Region "Código criado para checar o foco"

    ''' <summary>
    ''' A Static local inside an instance method is kept per instance. WPF can raise Loaded again
    ''' when the screen is re-attached, and this flag keeps focus from being forced onto
    ''' Tabelas_Originais a second time.
    ''' </summary>
    Private Sub Tela_Calculo_Preco_Venda_Simplificado_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        Static _initialLoadDone As Boolean = False

        If _initialLoadDone Then Exit Sub
        _initialLoadDone = True

        Tabelas_Originais.Focus()

    End Sub

#End Region

#Region "Tratamento Popup"

    Private Sub B_Ajuda_Calc_Preco_Venda_Simples_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Calc_Preco_Venda_Simples.MouseDown

        ' The popup reference persists between clicks. A new popup is created only when none
        ' exists or the last one is Fechado, so clicks while it is open do not stack copies.
        Static _ajudaPopup As Ajuda_Calc_Preco_Venda_Simples

        If _ajudaPopup Is Nothing OrElse _ajudaPopup.Situacao = JaltaRioPopup_Situacao.Fechado Then
            _ajudaPopup = New Ajuda_Calc_Preco_Venda_Simples
            _ajudaPopup.Mostrar(Me, B_Ajuda_Calc_Preco_Venda_Simples, Nothing)
        End If

    End Sub

#End Region

#Region "Pesquisas"

#Region "Produto"

    ''' <summary>
    ''' A new advanced search is built on each click. Its filter is cleared, the item type is forced
    ''' to Produto, and the type selector is disabled, so the user cannot change the type.
    ''' </summary>
    Private Sub Produto_Clicou_Lupa() Handles Busca_Produto.Clicou_Lupa

        _Pesquisa_Prod_Serv = New Tela_Busca_ProdServ_Avancada(S9_Classes.Tipo_Busca_Avancada_Prod_Serv.Busca_Simples, True, "Estilo_Borda_Externa_Cadastro", "Estilo_Expander_Busca_Cadastro", "", False, New UC_Texto_Adicional_Busca_Avancada_2, False)
        _Pesquisa_Prod_Serv.UC_Botoes_Adicionais.Visibility = Visibility.Collapsed

        _Pesquisa_Prod_Serv.Controlador.Controlador_Filtro.Limpar_Propriedades()
        _Pesquisa_Prod_Serv.Controlador.Controlador_Filtro_Busca_Avancada.Tipo_Prod_Serv = JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Classe_ProdServ_Filtros_Avancados.Tipo_Item.Produto)
        CType(_Pesquisa_Prod_Serv.UserControl_Filtro, UC_ProdServ_Busca_Avancada_Filtro_Consulta_2).Tipo_Item.IsEnabled = False

        ' These minimums match AlturaBusca and LarguraBusca below, which the Loaded handler uses
        ' to size the screen.
        _Pesquisa_Prod_Serv.MinHeight = 432
        _Pesquisa_Prod_Serv.MinWidth = 800

        With _Pesquisa_Prod_Serv.Controlador.Controlador_Filtro_Busca_Avancada
            .Tipo_Edicao = True
            .Tipo_Normal = True
            .Tipo_Lote = True
            .Tipo_Serie = True
            .Tipo_Servico = True
            .Tipo_Grade = True

            .Quantidade_Exibicao = Classe_ProdServ_Filtros_Avancados.Quantidades_Exibicao.D_100
            .Industria = Classe_ProdServ_Filtros_Avancados.Tipos_Industria.Todos

        End With

        _Pesquisa_Prod_Serv.Label_Titulo.Text = "Produtos - Consulta 2"

        ' Opens with the typed product text as the starting search, a 10-unit margin on all sides,
        ' and Busca_Classe as the next control.
        _Pesquisa_Prod_Serv.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, Busca_Classe, Busca_Produto.Text, New Thickness(10, 10, 10, 10), Busca_Produto, False, True, True, 0)

        ' Skips the resize wiring if the field is Nothing by the time Abrir_Selecao returns.
        If _Pesquisa_Prod_Serv Is Nothing Then Exit Sub

        Dim Janela As Window = Janela_Responsavel
        Dim Elemento As FrameworkElement = Me
        ' Held as Decimal locals so the lambdas capture them; they are converted with CInt for the
        ' animations and CDbl for the final sizes.
        Dim AlturaBusca As Decimal = 432
        Dim LarguraBusca As Decimal = 800

        ' When the search leaves the visual tree, the screen animates back to the Tela_Raiz
        ' minimums, whether or not a product was chosen.
        AddHandler _Pesquisa_Prod_Serv.Unloaded, Sub(sender As Object, e As RoutedEventArgs)
                                                     Call Animar_Altura(Elemento, CInt(Elemento.ActualHeight), CInt(Tela_Raiz.MinHeight), Nothing, 100, 0, Sub()
                                                                                                                                               Elemento.Height = Tela_Raiz.MinHeight
                                                                                                                                           End Sub, True)
                                                     Call Animar_Largura(Elemento, CInt(Elemento.ActualWidth), CInt(Tela_Raiz.MinWidth), Nothing, 100, 0, Sub()
                                                                                                                                             Elemento.Width = Tela_Raiz.MinWidth
                                                                                                                                         End Sub, True)
                                                 End Sub

        ' When the search loads, the screen grows to 432 by 800. The host window is resized
        ' only when it is a JaltaRioJanela_Host.
        AddHandler _Pesquisa_Prod_Serv.Loaded, Sub(sender As Object, e As RoutedEventArgs)
                                                   Call Animar_Altura(Elemento, CInt(Elemento.ActualHeight), CInt(AlturaBusca), Nothing, 100, 0, Sub()
                                                                                                                                     Elemento.Height = CDbl(AlturaBusca)
                                                                                                                                     If TypeOf Janela Is JaltaRioJanela_Host Then
                                                                                                                                         Janela.Width = CDbl(LarguraBusca)
                                                                                                                                     End If
                                                                                                                                 End Sub, False)
                                                   Call Animar_Largura(Elemento, CInt(Elemento.ActualWidth), CInt(LarguraBusca), Nothing, 100, 0, Sub()
                                                                                                                                      Elemento.Width = CDbl(LarguraBusca)
                                                                                                                                      If TypeOf Janela Is JaltaRioJanela_Host Then
                                                                                                                                          Janela.Height = CDbl(AlturaBusca)
                                                                                                                                      End If
                                                                                                                                  End Sub, False)
                                               End Sub

    End Sub

    ''' <summary>
    ''' On cancel, or when no row comes back, the product detail keeps its previous values.
    ''' </summary>
    Private Sub _Pesquisa_Prod_Serv_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Linha_Pesquisa_Avancada_Prod_Serv) Handles _Pesquisa_Prod_Serv.Terminou_Pesquisa

        If Cancelado Or Entidade_Selecionada Is Nothing Then Exit Sub

        ' The key, code and name are written between Desabilita_Buscas True and False. The flag is
        ' reset at the end, so later edits to the detail behave as before.
        Controlador.Detalhe_Prod_Serv.Desabilita_Buscas = True
        Controlador.Detalhe_Prod_Serv.Valor_Salvar = Entidade_Selecionada.Linha_Banco_Dados.Ordem
        Controlador.Detalhe_Prod_Serv.Valor_Chave = Entidade_Selecionada.Linha_Banco_Dados.Codigo
        Controlador.Detalhe_Prod_Serv.Valor_Detalhe = Entidade_Selecionada.Linha_Banco_Dados.Nome
        Controlador.Detalhe_Prod_Serv.Desabilita_Buscas = False

    End Sub

#End Region

#End Region

#Region "Log"

    ''' <summary>
    ''' Writes a normal-level Cadastros log for this screen and branch. The extra text carries the
    ''' controller's price table keys: origin 3 and destination 5, for example, give "Ordem tabela
    ''' preço Origem: 3, Ordem tabela preço Destino: 5".
    ''' </summary>
    Public Sub Grava_Log(ByVal Descricao As String, ByVal Tipo As S9_Utilitarios_Dados.Funcoes_Util_Dados.Tipo_Log)

        Call S9_Utilitarios_Dados.Funcoes_Util_Dados.Gravar_Log(S9_Utilitarios_Dados.Funcoes_Util_Dados.Modulo_Log.Cadastros, Tela_Enum, Tipo, S9_Utilitarios_Dados.Funcoes_Util_Dados.Nivel_Log.Normal, Descricao, 0, 0, "Ordem tabela preço Origem: " & Controlador.Controlador_Filtro.Ordem_Tabela_Preco_Original & ", Ordem tabela preço Destino: " & Controlador.Controlador_Filtro.Ordem_Tabela_Preco_Destino, Ambiente.Filial_Atual.Instancia.Ordem, 0, False)

    End Sub

#End Region

End Class
