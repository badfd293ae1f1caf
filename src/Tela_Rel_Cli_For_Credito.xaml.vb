' Runs the customer credit report screen. The customer is chosen through a lookup that the
' Text_Cliente magnifier opens, and the chosen customer's Ordem is written into the controller.
' Printing checks that a customer is set, saves the field settings and logs the action, then asks
' the controller to search the credit data. When the controller raises Pesquisa_Concluida, the
' screen either shows the error or shows a wait screen and opens the report. The screen shrinks or
' grows, with animation, to the lookup's minimum size while the lookup is open and returns to
' Tela_Raiz's minimum size when it ends.
Imports System.ComponentModel
Imports S9_Classe_Dados.Util.Log
Imports S9_Classe_Dados.Util.Log.[Enum]
Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Funcoes
Imports JaltaRioControls
Imports S9_Excecao.Excecoes.Validacao
Imports System.Windows.Input
Imports System.Drawing.Printing
Imports JaltaRio_Classe_Dados
Imports System.Windows
Imports System.Windows.Media.Animation

Public Class Tela_Rel_Cli_For_Credito
    Inherits JaltaRioTela_Acoplavel

#Region "Variaveis"


#End Region

#Region "Propriedades"
    ''' <summary>
    ''' Declared WithEvents so that Terminou_Pesquisa stays wired when a new lookup is assigned here
    ''' on each magnifier click.
    ''' </summary>
    Private WithEvents _Pesquisa_Fornecedor As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)
    ''' <summary>
    ''' WithEvents lets Controlador_Pesquisa_Concluida receive the result of Pesquisar_Credito,
    ''' whose outcome arrives through that event and not as a return value.
    ''' </summary>
    Private WithEvents _Controlador As New Classe_Cli_For_Credito_Relatorio
    ''' <summary>
    ''' One wait screen instance is kept for the screen's lifetime and shown again after each
    ''' completed search.
    ''' </summary>
    Private Tela_Espera As New Espera_Circular()


    Public ReadOnly Property Controlador() As Classe_Cli_For_Credito_Relatorio
        Get
            Return _Controlador
        End Get
    End Property
#End Region


    Public Sub New()

        ' Esta chamada é necessária para o designer.
        InitializeComponent()

        ' Adicione qualquer inicialização após a chamada InitializeComponent().
        DataContext = Controlador

    End Sub

#Region "Botões"
    Private Sub btnImprimir_Click() Handles btnImprimir.Click

        Dim Controle_Origem As Object = Nothing
        Dim Mensagem_080 As String = ""

        Try
            ' With no customer key, printing stops with the same validation exception the
            ' controller side would raise, and it is handled just below.
            If IsNothing(Controlador.Detalhe_Cli_For.Valor_Chave) Then
                Throw New S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco("Cliente")
            End If


            ' Settings are saved, and the log entry is written, before the search starts, so they
            ' are recorded even if Pesquisar_Credito fails afterwards.
            Controlador.Configuracao_Campos.Configuracoes.Salvar_Configuracoes(False)


            Dim pLogDesl080 As String

            pLogDesl080 = "Imprimiu relatório"
            Log.Escrever(Modulo.Desktop_Sistema_Cliente, Telas.DESKTOP_SISTEMA_CLIENTE_TELA_REL_CLI_FOR_CREDITO, Acao.Clicou_Botao_Confirma_Tela, pLogDesl080)

            btnImprimir.Focus()

        Catch ex As Campo_Obrigatorio_Branco
            ' Only a blank "Cliente" field marks Text_Cliente, shows the dialog and ends the click
            ' without searching.
            Select Case ex.Nome_Campo
                Case "Cliente"
                    Controle_Origem = Text_Cliente
                    Text_Cliente.Mensagem_Erro = ex.Message
                    Mensagem_080 = ex.Message
                    Dim Msg As New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", Mensagem_080, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Controle_Origem, False, "", True, False)
                    Exit Sub
                Case Else
            End Select
        End Try

        Try
            ' The search result is not used here; success or failure of the search itself is
            ' delivered through Pesquisa_Concluida, while exceptions thrown synchronously are
            ' shown in the dialog below.
            Controlador.Pesquisar_Credito()

        Catch ex As Exception
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Controle_Origem, Nothing, "", TextAlignment.Center, False, True, False)
        End Try

    End Sub

#End Region
    
#Region "Eventos da tela"

    Private Sub JaltaRioTextBox1_Clicou_Lupa(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Text_Cliente.Clicou_Lupa

        _Pesquisa_Fornecedor = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)("Clientes - Busca", New String() {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"}, "", "", "Nome", New CustomerSupplierSearchFilterView(), Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, S9_Ambiente.Ambiente.Versao_Shop.Todas, New Classe_Cli_For(False, False), Nothing, Nothing, "", Nothing)
        ' Keeps photo searching in step with the template: it is on only while
        ' "Busca_Completa_CliFor" is the active layout.
        AddHandler _Pesquisa_Fornecedor.Alterou_Template, Sub(send As Object, Nome_Template As String) _Pesquisa_Fornecedor.Controlador.Pesquisar_Fotos = Nome_Template = "Busca_Completa_CliFor"

        ' Sets the initial photo flag from the starting layout, since the handler above only fires
        ' on later template changes.
        _Pesquisa_Fornecedor.Controlador.Pesquisar_Fotos = _Pesquisa_Fornecedor.Layout_Inicial = "Busca_Completa_CliFor"
        ' Resets the filter, then restricts it to active customers only, excluding every other
        ' party type, with three records per page.
        With _Pesquisa_Fornecedor.Controlador.Controlador_Filtro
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

        Dim MyPropertyValue_Janela_Responsavel As Window = Janela_Responsavel
        Dim Tela_Atual As FrameworkElement = Me

        ' The height animation ends by fixing the final height and, for a JaltaRioJanela_Host,
        ' sizing the host window's width to the lookup.
        Animar_Altura(Tela_Atual, CInt(Tela_Atual.ActualHeight), CInt(_Pesquisa_Fornecedor.Altura_Minima), Nothing, 100, 0,
                      Sub()
                          Tela_Atual.Height = _Pesquisa_Fornecedor.Altura_Minima
                          If TypeOf MyPropertyValue_Janela_Responsavel Is JaltaRioJanela_Host Then
                              MyPropertyValue_Janela_Responsavel.Width = _Pesquisa_Fornecedor.Largura_Minima
                          End If
                      End Sub, False)
        Animar_Largura(Tela_Atual, CInt(Tela_Atual.ActualWidth), CInt(_Pesquisa_Fornecedor.Largura_Minima), Nothing, 100, 0,
                       Sub()
                           ' The lookup is opened fully transparent and then faded in over 100, so
                           ' it appears only once the screen has reached its new width.
                           _Pesquisa_Fornecedor.Opacity = 0
                           _Pesquisa_Fornecedor.Abrir_Selecao(Tela_Raiz,
                                                              Tela_Em_Si,
                                                              Text_Cliente,
                                                              Text_Cliente.Text,
                                                              New Thickness(30, 25, 30, 25),
                                                              Text_Cliente,
                                                              False,
                                                              Botoes_Controle_Tela.Mostrar_Chanfro,
                                                              True,
                                                              True,
                                                              True)
                           JaltaRio_Funcoes.Extensoes_Opacidade.Exibir(_Pesquisa_Fornecedor, 100, 0, Nothing, True)
                           Tela_Atual.Width = _Pesquisa_Fornecedor.Largura_Minima
                           If TypeOf MyPropertyValue_Janela_Responsavel Is JaltaRioJanela_Host Then
                               MyPropertyValue_Janela_Responsavel.Height = _Pesquisa_Fornecedor.Altura_Minima
                           End If
                       End Sub, False)

    End Sub

    ''' <summary>
    ''' Aciona eventos de teclado na tela
    ''' </summary>
    ''' <param name="sender">objeto que disparou o evento</param>
    ''' <param name="e">argumentos do evento</param>
    Private Sub Tela_Rel_Cli_For_Credito_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown

        ' Every key starts out handled, and the cases below give back the ones this screen does
        ' not use; for example, P without Ctrl becomes unhandled again so it can be typed.
        e.Handled = True

        Dim Modificador_Control_Win As Boolean = ((Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control)

        Select Case e.Key


            Case Key.P
                If Modificador_Control_Win Then
                    ' Ctrl+P follows the button's enabled state, so the shortcut cannot print when
                    ' the button could not.
                    If btnImprimir.IsEnabled Then
                        btnImprimir_Click()
                    End If
                Else
                    e.Handled = False
                End If


            Case Key.Escape
                'FECHAR A TELA
                Botoes_Controle_Tela.Fechar()

            Case Else
                e.Handled = False

        End Select

    End Sub

    Private Sub Tela_Rel_Cli_For_Credito_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        ' A Static local in an instance method is kept per instance, so focus moves to
        ' Text_Cliente only on this screen's first Loaded and not on later reloads, such as after
        ' re-docking.
        Static Primeira_Vez As Boolean = False

        If Primeira_Vez Then Exit Sub
        Primeira_Vez = True

        Text_Cliente.Focus()
    End Sub

    Private Sub _Pesquisa_Fornecedor_Terminou_Pesquisa(ByVal Cancelado As Boolean, ByVal Entidade_Selecionada As Cli_For_Movimento) Handles _Pesquisa_Fornecedor.Terminou_Pesquisa

        Dim MyPropertyValue_Janela_Responsavel As Window = Janela_Responsavel
        Dim Tela_Atual As FrameworkElement = Me

        ' Both animations run whether or not the lookup was cancelled, so the screen always
        ' returns to Tela_Raiz's minimum size.
        Animar_Altura(Tela_Atual, CInt(Tela_Atual.ActualHeight), CInt(Tela_Raiz.MinHeight), Nothing, 100, 0, Sub() Tela_Atual.Height = Tela_Raiz.MinHeight, True)
        Animar_Largura(Tela_Atual, CInt(Tela_Atual.ActualWidth), CInt(Tela_Raiz.MinWidth), Nothing, 100, 0, Sub() Tela_Atual.Width = Tela_Raiz.MinWidth, True)

        ' The customer changes only when an entity came back and the lookup was not cancelled; the
        ' saved value is the entity's Ordem.
        If Not Entidade_Selecionada Is Nothing Then
            If Cancelado Then Exit Sub
            Controlador.Detalhe_Cli_For.Valor_Salvar = Entidade_Selecionada.Ordem
        End If

    End Sub
#End Region


    Private Sub Controlador_Pesquisa_Concluida(ByVal sender As Object, ByVal e As Pesquisa_ConcluidaEventArgs) Handles _Controlador.Pesquisa_Concluida

        ' Marking the event handled tells the raiser this screen took care of the result,
        ' including the error case.
        e.Handled = True

        If Not e.Exception Is Nothing Then
            ' On error no report opens, and closing the dialog moves focus to the next control.
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", e.Exception.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Nothing, Sub() MoveFocus(New TraversalRequest(FocusNavigationDirection.Next)), "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        'ASSIM QUE CARREGAR
        Exibir_Tela(Tela_Espera, Tela_Raiz, Tela_Em_Si, False, 100, 0, True,
                    Async Sub()
                        ' The background task only posts the work back to the dispatcher, so the
                        ' report is opened on the UI thread after the wait screen has been shown.
                        Await Task.Run(Sub()
                                           Dispatcher.BeginInvoke(New UiCallback(Sub()
                                                                                     ' The report gets btnImprimir as Retorno_Foco before
                                                                                     ' it opens.
                                                                                     Relatorio.Retorno_Foco = btnImprimir
                                                                                     Controlador.Abrir_Relatorio_Credito_Cliente()
                                                                                 End Sub))
                                       End Sub)
                    End Sub, Nothing, True, Nothing)

    End Sub

#Region "Botões de controle da tela"
    Private Sub Botoes_Controle_Tela_Antes_Acoplar(ByVal sender As Object, ByVal e As JaltaRioControls.ControleTelaEventArgs) Handles Botoes_Controle_Tela.Antes_Acoplar
        Dim Janela_Desacoplada As Window = Janela_Responsavel
        ' Resizing is turned off only when the window is a JaltaRioJanela_Host.
        If TypeOf (Janela_Desacoplada) Is JaltaRioJanela_Host Then
            Janela_Desacoplada.ResizeMode = System.Windows.ResizeMode.NoResize
        End If
    End Sub


    Private Sub Botoes_Controle_Tela_PreviewMouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Botoes_Controle_Tela.PreviewMouseDoubleClick
        ' Marking the tunnelling preview handled swallows double clicks on the control-button bar
        ' before the bubbling double-click event is raised.
        e.Handled = True
    End Sub

#End Region

    
End Class
