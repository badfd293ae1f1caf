' A docked WPF screen that collects the filters for the sales-order report and starts it. Its
' fields bind to Controlador through DataContext. The branch and customer magnifier buttons open
' search panels inside Tela_Raiz, animating the screen (and a JaltaRioJanela_Host window) to fit
' the panel, then back to Tela_Raiz's minimum size. Printing runs the controller's search and maps
' validation exceptions to the offending field. The controller's Pesquisa_Concluida event then
' shows the wait screen and opens the report, or shows the error.
Imports System.Windows
Imports System.Windows.Input
Imports JaltaRioControls
Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Classe_Dados.Util
Imports S9_Classe_Dados.Util.Log.Log
Imports S9_Utilitarios_Dados
Imports S9_Ambiente.Ambiente
Imports S9_Excecao.Excecoes
Imports S9_Funcoes
Imports S9_Funcoes.Modulo_Animacoes
Imports S9_Funcoes.Animacoes
Imports JaltaRio_Funcoes
Imports Enum_Modulo = S9_Classe_Dados.Util.Log.[Enum].Modulo
Imports Enum_Telas = S9_Classe_Dados.Util.Log.[Enum].Telas
Imports Enum_Acao_INTERMEDIARIO = S9_Classe_Dados.Util.Log.[Enum].Acao_INTERMEDIARIO

Partial Public Class Tela_Rel_Pedido_de_Venda
  Inherits JaltaRioTela_Acoplavel

#Region "Declaracoes"
  Private Tempo As Decimal = 100

  ''' <summary>
  ''' Wait overlay shown by the Pesquisa_Concluida handler before the report opens, and hidden again
  ''' by the generic catch in B_Imprimir_Click.
  ''' </summary>
  Private Tela_Espera As Espera_Circular = New Espera_Circular

  Private _Buscando_Codigo As Boolean

  ''' <summary>
  ''' Declared WithEvents so _Controlador_Pesquisa_Concluida receives Pesquisa_Concluida. It is also
  ''' the DataContext that the XAML bindings read and write.
  ''' </summary>
  Public WithEvents Controlador As New Classe_Pedido_Venda_Relatorio

  ''' <summary>
  ''' Declared WithEvents so Terminou_Pesquisa reaches _Pesquisa_Cliente_Terminou_Pesquisa. Each
  ''' magnifier click replaces it with a new search panel.
  ''' </summary>
  Private WithEvents _Pesquisa_Cliente As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)
#End Region

#Region "Construtores e Destrutores"
  ''' <summary>
  ''' DataContext is assigned after InitializeComponent, so bindings created by the XAML resolve
  ''' against Controlador.
  ''' </summary>
  Public Sub New()

    InitializeComponent()

    ' Insira qualquer código de inicialização abaixo da chamada InitializeComponent().

    Me.DataContext = Controlador

  End Sub
#End Region

#Region "Métodos"


  ''' <summary>
  ''' Delegates opening the branch search to Controlador.Detalhe_Filial.Selecionar, passing the
  ''' typed text as the initial filter. It then finds the panel that call placed in Tela_Raiz and
  ''' hooks its Loaded and Unloaded events to resize the screen.
  ''' </summary>
  Private Sub Busca_Filial_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Busca_Filial.Clicou_Lupa
    Controlador.Detalhe_Filial.Selecionar(Tela_Raiz,
                                          Tela_Em_Si,
                                          "Filiais - Busca",
                                          Busca_Cliente,
                                          Nothing,
                                          Busca_Filial.Text,
                                          Nothing,
                                          Nothing,
                                          Nothing,
                                          "",
                                          Nothing,
                                          Nothing,
                                          New Thickness(10, 10, 10, 10),
                                          Busca_Filial,
                                          False,
                                          False,
                                          Estilo_Borda_Fundo_Modulos.Cor_Movimento,
                                          Nothing,
                                          0,
                                          False,
                                          True,
                                          True,
                                          "")

    ' Matches the exact type with Is GetType, so a subclass of Tela_Busca_Basicos would not be
    ' found. If no such child exists, no resize handlers are attached.
    Dim Tela_Busca As Tela_Busca_Basicos(Of Filiais, Filiais) = CType((From Telas As UIElement In Tela_Raiz.Children
                                                                       Where Telas.GetType Is GetType(Tela_Busca_Basicos(Of Filiais, Filiais))
                                                                       Select Telas).FirstOrDefault, Tela_Busca_Basicos(Of Filiais, Filiais))

    If Tela_Busca IsNot Nothing Then
      Dim Tela_Janela As Window = Janela_Responsavel
      Dim Tela As FrameworkElement = Me

      ' Target size is a fixed 392 x 508 content area plus the panel's padding. For example, a
      ' padding of 10 on every side gives a height of 412 and a width of 528.
      Dim Altura As Decimal = CDec(392 + (Tela_Busca.Padding.Top + Tela_Busca.Padding.Bottom))
      Dim Largura As Decimal = CDec(508 + (Tela_Busca.Padding.Right + Tela_Busca.Padding.Left))

      ' When the panel leaves the tree, both dimensions animate back to Tela_Raiz's minimums. The
      ' completion callbacks set Height and Width explicitly, so the final size does not depend on
      ' the animation's end value.
      AddHandler Tela_Busca.Unloaded, Sub()
                                        Animar_Altura(Tela,
                                                      Tela.ActualHeight,
                                                      Tela_Raiz.MinHeight,
                                                      Nothing,
                                                      100,
                                                      0,
                                                      New Animacoes.Opacidade_CallBack(Sub() Tela.Height = Tela_Raiz.MinHeight), True)

                                        Animar_Largura(Tela,
                                                       Tela.ActualWidth,
                                                       Tela_Raiz.MinWidth,
                                                       Nothing,
                                                       100,
                                                       0,
                                                       New Animacoes.Opacidade_CallBack(Sub() Tela.Width = Tela_Raiz.MinWidth), True)
                                      End Sub

      ' Opening the panel grows the screen to the computed size. The host window is resized only
      ' when it is a JaltaRioJanela_Host, so other windows keep their own size.
      AddHandler Tela_Busca.Loaded, Sub()
                                      Animar_Altura(Tela,
                                                    Tela.ActualHeight,
                                                    Altura,
                                                    Nothing,
                                                    100,
                                                    0,
                                                    New Animacoes.Opacidade_CallBack(Sub()
                                                                                       Tela.Height = Altura

                                                                                       If TypeOf Tela_Janela Is JaltaRioControls.JaltaRioJanela_Host Then
                                                                                         Tela_Janela.Width = Largura
                                                                                       End If
                                                                                     End Sub), False)

                                      Animar_Largura(Tela,
                                                     Tela.ActualWidth,
                                                     Largura,
                                                     Nothing,
                                                     100,
                                                     0,
                                                     New Animacoes.Opacidade_CallBack(Sub()
                                                                                        Tela.Width = Largura

                                                                                        If TypeOf Tela_Janela Is JaltaRioControls.JaltaRioJanela_Host Then
                                                                                          Tela_Janela.Height = Altura
                                                                                        End If
                                                                                      End Sub), False)
                                    End Sub
    End If
  End Sub


  ''' <summary>
  ''' Builds a fresh client search panel for every click, offering three templates. The screen is
  ''' resized first, and the panel is opened only after the width animation completes.
  ''' </summary>
  Private Sub Busca_Cliente_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Busca_Cliente.Clicou_Lupa

    _Pesquisa_Cliente = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For,
        Tela_Cli_For)("Clientes - Busca",
                      New String() {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"},
                      "Estilo_Expander_Busca_Movimento",
                      "Estilo_Borda_Externa_Movimento",
                      "Nome",
                      New CustomerSupplierSearchFilterView(),
                      Nothing,
                      Nothing,
                      False, False,
                      Nothing, "", "Últimos Acessados", Nothing, True,
                      Nothing, False, Versao_Shop.Shop9, New Classe_Cli_For(False, False),
                      Nothing, Nothing, "", Nothing)

    ' Photo lookup stays on only while the full template "Busca_Completa_CliFor" is shown. The
    ' same comparison is applied once to Layout_Inicial below, because the event covers only later
    ' template changes.
    AddHandler _Pesquisa_Cliente.Alterou_Template, Sub(send As Object, Nome_Template As String)
                                                     _Pesquisa_Cliente.Controlador.Pesquisar_Fotos = Nome_Template = "Busca_Completa_CliFor"
                                                   End Sub

    _Pesquisa_Cliente.Controlador.Pesquisar_Fotos = _Pesquisa_Cliente.Layout_Inicial = "Busca_Completa_CliFor"

    ' Clears any earlier filter state, then restricts the search to active records of the client
    ' type only, with 3 records per page.
    With _Pesquisa_Cliente.Controlador.Controlador_Filtro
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

    Dim Tela_Janela As Window = Janela_Responsavel
    Dim Tela As FrameworkElement = Me

    ' Height and width animate toward the panel's minimum size in parallel. Each completion
    ' callback pins the final value on the screen and, for a JaltaRioJanela_Host, on the host
    ' window.
    Animar_Altura(Tela, Tela.ActualHeight,
                  _Pesquisa_Cliente.Altura_Minima, Nothing, 100, 0, New Animacoes.Opacidade_CallBack(Sub()
                                                                                                      Tela.Height = _Pesquisa_Cliente.Altura_Minima

                                                                                                      If TypeOf Tela_Janela Is JaltaRioControls.JaltaRioJanela_Host Then
                                                                                                        Tela_Janela.Width = _Pesquisa_Cliente.Largura_Minima
                                                                                                      End If
                                                                                                    End Sub), False)

    Animar_Largura(Tela, Tela.ActualWidth,
                   _Pesquisa_Cliente.Largura_Minima,
                   Nothing, 100, 0, New Animacoes.Opacidade_CallBack(Sub()
                                                                       ' The panel starts transparent so Abrir_Selecao can
                                                                       ' attach it without a visible flash. Exibir then
                                                                       ' fades it in over 100.
                                                                       _Pesquisa_Cliente.Opacity = 0
                                                                       _Pesquisa_Cliente.Abrir_Selecao(
                                                                         Tela_Raiz, Tela_Em_Si, DatePicker_Data_Inicial, Busca_Cliente.Text, New Thickness(10, 10, 10, 10), Busca_Cliente, False, Botoes_Controle_Tela.Mostrar_Chanfro, True, True, True)
                                                                       _Pesquisa_Cliente.Exibir(100, 0, Nothing, True)
                                                                       Tela.Width = _Pesquisa_Cliente.Largura_Minima

                                                                       If TypeOf Tela_Janela Is JaltaRioControls.JaltaRioJanela_Host Then
                                                                         Tela_Janela.Height = _Pesquisa_Cliente.Altura_Minima
                                                                       End If
                                                                     End Sub), False)
  End Sub

  ''' <summary>
  ''' Runs on both selection and cancellation. The screen always shrinks back to Tela_Raiz's minimum
  ''' size first; the selection is copied only when an entity came back and Cancelado is False.
  ''' </summary>
  Private Sub _Pesquisa_Cliente_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Cli_For_Movimento) Handles _Pesquisa_Cliente.Terminou_Pesquisa
    With Janela_Responsavel
      Dim Tela As FrameworkElement = Me

      Animar_Altura(Tela,
                    Tela.ActualHeight,
                    Tela_Raiz.MinHeight,
                    Nothing,
                    100,
                    0,
                    New Animacoes.Opacidade_CallBack(Sub()
                                                       Tela.Height = Tela_Raiz.MinHeight
                                                     End Sub), True)

      Animar_Largura(Tela,
                     Tela.ActualWidth,
                     Tela_Raiz.MinWidth,
                     Nothing,
                     100,
                     0,
                     New Animacoes.Opacidade_CallBack(Sub()
                                                        Tela.Width = Tela_Raiz.MinWidth
                                                      End Sub), True)
    End With

    If Not Entidade_Selecionada Is Nothing Then
      If Cancelado Then Exit Sub

      With Controlador.Detalhe_Cliente
        ' The Cli_For_Movimento result is cast to Cli_For. Codigo becomes the lookup key, Nome is
        ' the displayed text, and Ordem is the value stored on save.
        .Valor_Chave = CType(Entidade_Selecionada, Cli_For).Codigo
        .Valor_Detalhe = CType(Entidade_Selecionada, Cli_For).Nome
        .Valor_Salvar = CType(Entidade_Selecionada, Cli_For).Ordem
      End With

    End If
  End Sub

#Region "Botoes"
  ''' <summary>
  ''' Takes no parameters so the KeyDown handler can call it directly for Ctrl+P. Handles still
  ''' binds it to the Click event.
  ''' </summary>
  Private Sub B_Imprimir_Click() Handles B_Imprimir.Click
    Dim Campo As Object = Nothing

    Dim Mensagem As String = ""

    Try


      ' Validation failures surface as exceptions from this call. Completion is reported through
      ' Controlador.Pesquisa_Concluida, which opens the report.
      Controlador.Pesquisar_Pedido_Venda()


      ' The log entry is written only when the search call returns without throwing. It records
      ' the readable name of the selected layout.
      Dim Log As String = "Imprimiu relatório - " & Ex_Enumeradores.Ler_Nome(Controlador.Layout)

      Escrever(Enum_Modulo.Movimento,
               Enum_Telas.Tela_de_Pedido_de_Venda,
               Enum_Acao_INTERMEDIARIO.Relatorio,
               Log)


    Catch CampoObrig As Validacao.Campo_Obrigatorio_Branco
      ' Maps the controller's field name to the control that shows the error, so the dialog can
      ' point at it. An unmatched name leaves Campo as Nothing, and the dialog opens without a
      ' target control.
      Select Case CampoObrig.Nome_Campo

        Case "Data Inicial"
          Campo = DatePicker_Data_Inicial
          DatePicker_Data_Inicial.Mensagem_Erro = CampoObrig.Message

        Case "Data Final"
          Campo = DatePicker_Data_Final
          DatePicker_Data_Final.Mensagem_Erro = CampoObrig.Message

      End Select
      Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", CampoObrig.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, CType(Campo, UIElement), Nothing, "", TextAlignment.Center, False, True, False)

    Catch CampoIncorr As Validacao.Campo_Incorreto
      Select Case CampoIncorr.Nome_Campo

        Case "Filial Acesso"
          Campo = Busca_Filial
          Busca_Filial.Mensagem_Erro = CampoIncorr.Message

      End Select
      Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", CampoIncorr.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, CType(Campo, UIElement), Nothing, "", TextAlignment.Center, False, True, False)

    Catch EX As Exception
      Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", EX.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Nothing, Nothing, "", TextAlignment.Center, False, True, False)

      ' Only the generic failure path hides the wait overlay; the validation branches leave it
      ' untouched.
      Ocultar_Tela(Tela_Espera, 300, 0, True, Nothing, False, Nothing)

    End Try

  End Sub


  ''' <summary>
  ''' The key is marked handled up front and released in every branch that does not act on it. Plain
  ''' P therefore still reaches text inputs, while Ctrl+P and Escape stop here.
  ''' </summary>
  Private Sub Tela_Rel_Pedido_de_Venda_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

    e.Handled = True

    ' Tests only the Control bit, so Ctrl+Shift+P also counts as Ctrl+P.
    Dim Ctrl As Boolean = ((Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control)

    Select Case e.Key

      Case Key.P
        If Ctrl Then

          ' Ctrl+P is ignored while the button is disabled, matching what a mouse click could do.
          If B_Imprimir.IsEnabled Then B_Imprimir_Click()

        Else
          e.Handled = False

        End If

      Case Key.Escape
        ' Escape closes the screen through the standard control buttons and stays handled.
        Botoes_Controle_Tela.Fechar()

      Case Else
        e.Handled = False

    End Select

  End Sub

#End Region


  ''' <summary>
  ''' Loaded can fire again each time the element re-enters the visual tree. The Static flag limits
  ''' the initial focus on the branch field to the first load of this instance.
  ''' </summary>
  Private Sub B_Imprimir_Loaded(sender As Object, e As RoutedEventArgs) Handles B_Imprimir.Loaded
    Static Jah_Carregou As Boolean = False

    If Jah_Carregou Then Exit Sub

    Jah_Carregou = True

    Busca_Filial.Focus()
  End Sub

  ''' <summary>
  ''' On success, the wait overlay fades in over 300. Its completion callback queues the report
  ''' opening through Dispatcher.BeginInvoke, so it runs after the current dispatcher work finishes.
  ''' Relatorio.Retorno_Foco is set first so focus can return to the print button.
  ''' </summary>
  Private Sub _Controlador_Pesquisa_Concluida(sender As Object, e As JaltaRio_Classe_Dados.Pesquisa_ConcluidaEventArgs) Handles Controlador.Pesquisa_Concluida

    e.Handled = True

    If e.Exception Is Nothing Then

      Exibir_Tela(Tela_Espera, Tela_Raiz, Tela_Em_Si, False, 300, 0, True, New Animacoes.Opacidade_CallBack(Sub()
                                                                                                             Me.Dispatcher.BeginInvoke(Sub()
                                                                                                                                         Relatorio.Retorno_Foco = B_Imprimir
                                                                                                                                         Controlador.Abrir_Relatorios()
                                                                                                                                       End Sub)
                                                                                                           End Sub), Nothing, True, Nothing)
    Else
      ' On failure, the message is shown in a dialog. The callback passed to it moves keyboard
      ' focus to the next element.
      Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", e.Exception.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Nothing, Sub() Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next)), "", TextAlignment.Center, False, True, False)

    End If
  End Sub
#End Region


End Class
