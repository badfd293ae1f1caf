' Runs a report screen for technician service orders. The screen binds to a report controller that
' collects branch, technician, customer, order-type, status and date filters. Printing (button or
' Ctrl+P) asks the controller to search and maps validation errors back to the matching date
' field. When the controller raises its completion event, a circular wait indicator is shown and
' the report opens afterwards through the dispatcher. The technician and customer lookups each
' build a fresh search screen, preset its filter and animate this screen to the search screen's
' minimum size; their completion handlers shrink it back and copy the chosen record into the
' controller's detail object.
Imports System.Windows
Imports System.Windows.Input
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Classe_Dados
Imports JaltaRioControls
Imports S9_Utilitarios_Dados

''' <summary>
''' Dockable screen whose controller serves as both the binding source and the source of the
''' completion event, so the report flow is split: btnImprimir_Click starts the search and
''' Controlador_Pesquisa_Concluida carries it on when that event arrives.
''' </summary>
Public Class Tela_Rel_OS_Tecnico
  Inherits JaltaRioTela_Acoplavel

#Region "Controles da Tela"

  ''' <summary>
  ''' Controlador responsável por tratar as requisições da tela
  ''' </summary>
  Public WithEvents Controlador As Classe_OS_Tecnico_Relatorio

  ''' <summary>
  ''' A new instance is assigned on every magnifier click; WithEvents makes the Terminou_Pesquisa
  ''' handlers follow whichever instance is current.
  ''' </summary>
  Private WithEvents _Pesquisa_Tecnico As Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)
  Private WithEvents _Pesquisa_Cliente As Tela_Busca_Simples(Of S9DbContext, Cli_For, View_Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)

#End Region

#Region "Inicialização"

  ''' <summary>
  ''' Construtor da Tela de OS Técnico
  ''' </summary>
  Public Sub New()

    ' The controller is created before InitializeComponent and assigned as DataContext right after
    ' it, and the option lists are filled only once that binding source is in place.
    Me.Controlador = New S9_Classes.Classe_OS_Tecnico_Relatorio

    ' Chamada obrigatória pelo designer.
    InitializeComponent()

    ' Adicione quaisquer outros inicializadores após a chamada InitializeComponent().
    ' Define o contexto de dados do formulário como o controlador.
    Me.DataContext = Controlador

    ' Adiciona as opções dos controles.
    Me.Controlador.Adiciona_Situacao()
    Me.Controlador.Adiciona_Tipo_OS()

  End Sub

#End Region

#Region "Eventos do Programador"

  ''' <summary>
  ''' The event is marked handled up front, and the flag is cleared only for keys this screen does
  ''' not consume. Ctrl+P stays swallowed even when the print button is disabled. Escape closes the
  ''' screen through the control buttons.
  ''' </summary>
  Private Sub Tela_Rel_OS_Tecnico_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

    e.Handled = True

    Dim Ctrl_Precionado As Boolean

    ' Only the Control bit is tested, so Ctrl+Shift+P still counts as Ctrl pressed.
    Ctrl_Precionado = ((Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control)

    Select Case e.Key
      Case Key.P
        If Ctrl_Precionado Then

          ' Checking IsEnabled stops the shortcut from printing while the button itself is
          ' unavailable.
          If Me.btnImprimir.IsEnabled Then

            Call btnImprimir_Click()

          End If

        Else
          ' A plain P without Ctrl must still reach text inputs, so it is passed on.
          e.Handled = False
        End If
      Case Key.Escape

        Call Botoes_Controle_Tela.Fechar()

      Case Else
        e.Handled = False
    End Select

  End Sub

  ''' <summary>
  ''' Resizing is locked only when the screen sits in the dockable host window type; any other
  ''' window keeps its resize mode.
  ''' </summary>
  Private Sub Tela_Rel_OS_Tecnico_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

    Dim Janela As Window = Janela_Responsavel

    If TypeOf Janela Is JaltaRioControls.JaltaRioJanela_Host Then

      Janela.ResizeMode = ResizeMode.NoResize

    End If

    'Abre a tela com o foco em Filial
    Text_Filial.Focus()

  End Sub

  ''' <summary>
  ''' Double-clicks on the control-button strip are swallowed while the screen is undocked and let
  ''' through only when it is docked.
  ''' </summary>
  Private Sub Botoes_Controle_Tela_PreviewMouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles Botoes_Controle_Tela.PreviewMouseDoubleClick

    If Me.Acoplado <> True Then
      e.Handled = True
    Else
      e.Handled = False
    End If

  End Sub

  ''' <summary>
  ''' Declared without parameters so the key handler can call it directly; the Handles clause still
  ''' binds it to Click. The log entry is written only when Pesquisar_OS_Tecnico returns without
  ''' throwing.
  ''' </summary>
  Private Sub btnImprimir_Click() Handles btnImprimir.Click

    Dim Ctrl_Foco As Object = Nothing
    Dim Msg_Erro As String = ""

    Try

      Controlador.Pesquisar_OS_Tecnico()


      Dim LOG_MSG As String

      LOG_MSG = "Imprimiu relatório"

      Call S9_Classe_Dados.Util.Log.Log.Escrever(Util.Log.[Enum].Modulo.WinCorp_control, _
                                                          Util.Log.[Enum].Telas.Tela_Rel_Nota_Saida, _
                                                          Util.Log.[Enum].Acao_INTERMEDIARIO.Visualizou_Relatorio, _
                                                          LOG_MSG)


    Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco

      ' The exception's field name picks which date picker receives the error text and the focus.
      ' A name not listed leaves Ctrl_Foco as Nothing, so the dialog opens with no focus target.
      Select Case ex.Nome_Campo
        Case "Data Inicial"
          Ctrl_Foco = Data_De
          Data_De.Mensagem_Erro = ex.Message
        Case "Data Final"
          Ctrl_Foco = Data_Ate
          Data_Ate.Mensagem_Erro = ex.Message
        Case "Data Inicial Conclusao"
          Ctrl_Foco = Data_De_Conclusao
          Data_De_Conclusao.Mensagem_Erro = ex.Message
        Case "Data Final Conclusao"
          Ctrl_Foco = Data_Ate_Conclusao
          Data_Ate_Conclusao.Mensagem_Erro = ex.Message
      End Select

      Call Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Quadrado_75, Nothing, Ctrl_Foco, Nothing, "", TextAlignment.Center, False, True, False)

    Catch ex As S9_Excecao.Excecoes.Permissao.Relatorio_Exclusivo_Corporate

      ' A corporate-only report error is shown as a warning with no control to focus.
      Call Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Quadrado_75, Nothing, Nothing, Nothing, "", TextAlignment.Center, False, True, False)

    Catch ex As Exception

      ' Any other failure uses the "Erro" title instead of "Atenção".
      Call Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Quadrado_75, Nothing, Nothing, Nothing, "", TextAlignment.Center, False, True, False)

    End Try

  End Sub

#End Region

#Region "Eventos do Controlador"

  Private Sub Text_Filial_Clicou_Lupa(ByVal sender As Object, ByVal e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Filial.Clicou_Lupa

    ' The branch lookup is delegated to the controller's branch detail object, with the field's
    ' current text passed along.
    Call Controlador.Detalhe_Filial.Selecionar(Tela_Raiz, Tela_Em_Si, "Filiais - Busca", Text_Tecnico, Nothing, Text_Filial.Text,
                                               Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Text_Filial, False, False,
                                               S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, True, True, True, "")

  End Sub

  Private Sub Text_Tecnico_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Tecnico.Clicou_Lupa

    ' A new search screen is built on each click. It has three template names, searches by Nome
    ' and uses the movement module styles.
    _Pesquisa_Tecnico = New Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)("Técnicos - Busca",
                                                                                                         {"Busca_Simples_Funcionarios", "Busca_Media_Funcionarios", "Busca_Completa_Funcionarios"},
                                                                                                         "Estilo_Expander_Busca_Movimento",
                                                                                                         "Estilo_Borda_Externa_Movimento",
                                                                                                         "Nome",
                                                                                                         New Tela_Funcionarios_Busca_Filtro(),
                                                                                                         Nothing, Nothing, False, False, Nothing, "",
                                                                                                         "Últimos Acessados",
                                                                                                         Nothing, True, Nothing, False,
                                                                                                         S9_Ambiente.Ambiente.Versao_Shop.Todas,
                                                                                                         New Classe_Funcionarios(False, False),
                                                                                                         Nothing, Nothing, "", Nothing)

    With _Pesquisa_Tecnico.Controlador.Controlador_Filtro

      ' The reset comes first so that it cannot wipe the settings that follow. The settings then
      ' limit the search to active technicians, three records per page.
      .Limpar_Propriedades()

      .Todos_Ativo_Inativo = False

      .Tecnico = True

      .Ativo = True

      .Registros_Pagina = 3

    End With

    AddHandler _Pesquisa_Tecnico.Alterou_Template, Sub(send, Nome_Template)

                                                     ' Photos are searched only while the complete
                                                     ' template is the active one.
                                                     _Pesquisa_Tecnico.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_Funcionarios")

                                                   End Sub

    ' The window is captured once so both animation callbacks resize the same one.
    Dim Janela As Window = Janela_Responsavel
    Dim Tela As FrameworkElement = Me

    ' Both animations run for 100 ms. The host window is resized only when it is a
    ' JaltaRioJanela_Host.
    Call Animar_Altura(Tela, CInt(Tela.ActualHeight), CInt(_Pesquisa_Tecnico.Altura_Minima), Nothing, 100, 0,
                       Sub()
                         ' Once the height animation ends, Height is set explicitly to the target
                         ' value. The host window's width follows only when the window is the
                         ' dockable host type.
                         Tela.Height = _Pesquisa_Tecnico.Altura_Minima
                         If TypeOf Janela Is JaltaRioControls.JaltaRioJanela_Host Then
                           Janela.Width = _Pesquisa_Tecnico.Largura_Minima
                         End If
                       End Sub, False)

    Call Animar_Largura(Tela, CInt(Tela.ActualWidth), CInt(_Pesquisa_Tecnico.Largura_Minima), Nothing, 100, 0,
                        Sub()
                          ' The search screen is opened at zero opacity and then faded in over 100
                          ' ms, so it does not flash in before the width animation has finished.
                          _Pesquisa_Tecnico.Opacity = 0
                          Call _Pesquisa_Tecnico.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, Text_Cliente, Text_Tecnico.Text, New Thickness(10, 40, 10, 10), Text_Tecnico, False, True, True, True, True)
                          Call JaltaRio_Funcoes.Extensoes_Opacidade.Exibir(_Pesquisa_Tecnico, 100, 0, Nothing, True)
                          Tela.Width = _Pesquisa_Tecnico.Largura_Minima
                          If TypeOf Janela Is JaltaRioControls.JaltaRioJanela_Host Then
                            Janela.Height = _Pesquisa_Tecnico.Altura_Minima
                          End If
                        End Sub, False)

  End Sub

  ''' <summary>
  ''' The screen is restored to the root's minimum size before the cancel and null checks, so it
  ''' shrinks back even when nothing was chosen.
  ''' </summary>
  Private Sub _Pesquisa_Tecnico_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Funcionarios) Handles _Pesquisa_Tecnico.Terminou_Pesquisa

    Dim Tempo_Animacao As Decimal = 100

    Dim Tela As FrameworkElement = Me

    Call Animar_Altura(Tela, CInt(Tela.ActualHeight), CInt(Tela_Raiz.MinHeight), Nothing, CInt(Tempo_Animacao), 0,
                       Sub() Tela.Height = Tela_Raiz.MinHeight, True)

    Call Animar_Largura(Tela, CInt(Tela.ActualWidth), CInt(Tela_Raiz.MinWidth), Nothing, CInt(Tempo_Animacao), 0,
                        Sub() Tela.Width = Tela_Raiz.MinWidth, True)

    If Cancelado Then Exit Sub

    If Entidade_Selecionada Is Nothing Then Exit Sub

    With Controlador.Detalhe_Tecnico

      ' Desabilita_Buscas is switched on for the three assignments and off only after all of them.
      ' Resetting it earlier would let a partial set of values be written with searches enabled.
      .Desabilita_Buscas = True

      ' Ordem becomes the saved value, Codigo the key and Nome the displayed detail.
      .Valor_Salvar = Entidade_Selecionada.Ordem
      .Valor_Chave = Entidade_Selecionada.Codigo
      .Valor_Detalhe = Entidade_Selecionada.Nome

      .Desabilita_Buscas = False

    End With

  End Sub

  Private Sub Text_Cliente_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Cliente.Clicou_Lupa

    ' Mirrors the technician lookup, but uses the customer view entity and the movement customer
    ' controller.
    _Pesquisa_Cliente = New Tela_Busca_Simples(Of S9DbContext, Cli_For, View_Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)("Clientes - Busca",
                                                                                                         {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"},
                                                                                                         "Estilo_Expander_Busca_Movimento",
                                                                                                         "Estilo_Borda_Externa_Movimento",
                                                                                                         "Nome",
                                                                                                         New CustomerSupplierSearchFilterView(),
                                                                                                         Nothing, Nothing, False, False, Nothing, "",
                                                                                                         "Últimos Acessados",
                                                                                                         Nothing, True, Nothing, False,
                                                                                                         S9_Ambiente.Ambiente.Versao_Shop.Todas,
                                                                                                         New Classe_Cli_For_Movimento(),
                                                                                                         Nothing, Nothing, "", Nothing)

    ' The filter controller is replaced with a new customer/supplier filter configuration before
    ' it is set up, so the later settings apply to this object.
    _Pesquisa_Cliente.Controlador.Controlador_Filtro = New Classe_Configuracoes_Filtros_Cli_For(False, "Cli_For")

    With _Pesquisa_Cliente.Controlador.Controlador_Filtro

      .Limpar_Propriedades()

      ' Only the customer type stays enabled; every other party type is cleared.
      .Tipo_Cliente = True
      .Tipo_Comissionado = False
      .Tipo_Outros = False
      .Tipo_Revendedor = False
      .Tipo_Fornecedor = False
      .Tipo_Funcionario = False

      .Todos_Ativo_Inativo = False

      .Ativo = True

    End With

    AddHandler _Pesquisa_Cliente.Alterou_Template, Sub(send, Nome_Template)

                                                     _Pesquisa_Cliente.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_CliFor")

                                                   End Sub

    ' Sets the photo flag from the initial layout, so it is correct before any template change.
    ' The handler above keeps it in step afterwards.
    _Pesquisa_Cliente.Controlador.Pesquisar_Fotos = (_Pesquisa_Cliente.Layout_Inicial = "Busca_Completa_CliFor")

    Dim Janela As Window = Janela_Responsavel
    Dim Tela As FrameworkElement = Me

    Call Animar_Altura(Tela, CInt(Tela.ActualHeight), CInt(_Pesquisa_Cliente.Altura_Minima), Nothing, 100, 0,
                       Sub()
                         Tela.Height = _Pesquisa_Cliente.Altura_Minima
                         If TypeOf Janela Is JaltaRioControls.JaltaRioJanela_Host Then
                           Janela.Width = _Pesquisa_Cliente.Largura_Minima
                         End If
                       End Sub, False)

    Call Animar_Largura(Tela, CInt(Tela.ActualWidth), CInt(_Pesquisa_Cliente.Largura_Minima), Nothing, 100, 0,
                        Sub()
                          _Pesquisa_Cliente.Opacity = 0
                          ' The same fade-in sequence as the technician search, with Data_De
                          ' passed where the technician search passes Text_Cliente.
                          Call _Pesquisa_Cliente.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, Data_De, Text_Cliente.Text, New Thickness(10, 40, 10, 10), Text_Cliente, False, True, True, True, True)
                          Call JaltaRio_Funcoes.Extensoes_Opacidade.Exibir(_Pesquisa_Cliente, 100, 0, Nothing, True)
                          Tela.Width = _Pesquisa_Cliente.Largura_Minima
                          If TypeOf Janela Is JaltaRioControls.JaltaRioJanela_Host Then
                            Janela.Height = _Pesquisa_Cliente.Altura_Minima
                          End If
                        End Sub, False)

  End Sub

  ''' <summary>
  ''' The same shrink-then-copy sequence as the technician handler, writing into the customer detail
  ''' object instead.
  ''' </summary>
  Private Sub _Pesquisa_Cliente_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As View_Cli_For_Movimento) Handles _Pesquisa_Cliente.Terminou_Pesquisa

    Dim Tempo_Animacao As Decimal = 100

    Dim Tela As FrameworkElement = Me

    Call Animar_Altura(Tela, CInt(Tela.ActualHeight), CInt(Tela_Raiz.MinHeight), Nothing, CInt(Tempo_Animacao), 0,
                       Sub() Tela.Height = Tela_Raiz.MinHeight, True)

    Call Animar_Largura(Tela, CInt(Tela.ActualWidth), CInt(Tela_Raiz.MinWidth), Nothing, CInt(Tempo_Animacao), 0,
                        Sub() Tela.Width = Tela_Raiz.MinWidth, True)

    If Cancelado Then Exit Sub

    If Entidade_Selecionada Is Nothing Then Exit Sub

    With Controlador.Detalhe_Cliente

      .Desabilita_Buscas = True

      .Valor_Salvar = Entidade_Selecionada.Ordem
      .Valor_Chave = Entidade_Selecionada.Codigo
      .Valor_Detalhe = Entidade_Selecionada.Nome

      .Desabilita_Buscas = False

    End With

  End Sub

  Private Sub Controlador_Pesquisa_Concluida(sender As Object, e As JaltaRio_Classe_Dados.Pesquisa_ConcluidaEventArgs) Handles Controlador.Pesquisa_Concluida

    Dim Espera_Circular As Espera_Circular
    Dim Margin_Tela As Nullable(Of Thickness)


    ' Marked handled before either branch runs, so the error path counts as handled too.
    e.Handled = True

    If Not e.Exception Is Nothing Then

      ' Shows the controller's exception message and passes a callback that moves focus to the
      ' next element, then stops without opening the report.
      Call Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", e.Exception.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Quadrado_75, Nothing, Nothing, Sub() Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next)), "", TextAlignment.Center, False, True, False)

      Exit Sub

    End If

    Espera_Circular = New Espera_Circular

    ' Margin_Tela is never assigned, so the nullable margin reaches Exibir_Tela without a value.
    ' OpenReportLater is handed over as the callback that follows the wait indicator.
    Call Exibir_Tela(Espera_Circular, Tela_Raiz, Tela_Em_Si, False, 300, 0, True, AddressOf OpenReportLater, Margin_Tela, True, Nothing)

  End Sub

  Private Sub OpenReportLater()

    ' BeginInvoke queues the report opening instead of running it inside the current call.
    ' btnImprimir is stored in Relatorio.Retorno_Foco before Abrir_Relatorio runs.
    Me.Dispatcher.BeginInvoke(Sub()
                                S9_Classes.Relatorio.Retorno_Foco = btnImprimir
                                Controlador.Abrir_Relatorio()
                              End Sub)

  End Sub

  Private Sub B_Ajuda_Os_Tecnico_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Os_Tecnico.MouseUp

    ' Static keeps the popup reference across clicks. A new popup is created only when none exists
    ' or the last one has closed, so clicks while it is open do nothing.
    Static HelpPopup As Ajuda_Rel_Os_Tecnico

    If HelpPopup Is Nothing OrElse HelpPopup.Situacao = JaltaRioPopup_Situacao.Fechado Then

      HelpPopup = New Ajuda_Rel_Os_Tecnico


      Call HelpPopup.Mostrar(Me, B_Ajuda_Os_Tecnico, Nothing)

    End If

  End Sub

#End Region

End Class
