' A docked report screen for payable and paid accounts. A controller built from the report type
' becomes the data context and does the validation, printing and preview, while the screen handles
' lookups, focus, shortcuts and help popups. The branch, cost center, department and plan lookups
' delegate to the controller's detail objects. The supplier lookup builds its own search screen,
' grows this screen with animations and shrinks it back when the search ends. Each lookup records
' its field in Foco, so Move_Foco_Proximo can move focus on from there once, whether it runs after
' a selection or on the controller's Move_Foco event.
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes
Imports JaltaRioControls
Imports System.ComponentModel
Imports System.Data.Entity
Public Class Tela_Rel_Contas_A_Pagar_Pagas
    Inherits JaltaRioTela_Acoplavel


    ''' <summary>
    ''' Duration value passed to every height, width and fade animation started by this screen.
    ''' </summary>
    Dim Tempo As Decimal = 100
    ''' <summary>
    ''' WithEvents binds Terminou_Pesquisa to whichever instance is assigned, and
    ''' Fornecedor_Clicou_Lupa assigns a new one on every click, so the handler follows the latest
    ''' search screen.
    ''' </summary>
    Dim WithEvents _Pesquisa_Fornecedor As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)
    Dim WithEvents _Controlador As S9_Classes.Classe_Contas_Pagar_Pagas_Relatorios
    ''' <summary>
    ''' Field whose lookup was opened last; Move_Foco_Proximo moves focus from it and then clears
    ''' it, so each selection advances focus at most once.
    ''' </summary>
    Private Foco As Control
    Dim Tela_Espera As Espera_Circular
    ''' <summary>
    ''' The controller is built before InitializeComponent and set as DataContext right after it, so
    ''' bindings resolve against it; its Move_Foco event drives the same focus advance used after a
    ''' supplier pick.
    ''' </summary>
    Public Sub New(Tipo As S9_Ambiente.Enumerador.Relatorios.Tipo_Relatorios_Contas)
        ' Esta chamada é exigida pelo designer.
        _Controlador = New S9_Classes.Classe_Contas_Pagar_Pagas_Relatorios(Tipo)
        InitializeComponent()
        ' Adicione qualquer inicialização após a chamada InitializeComponent().
        DataContext = _Controlador
        AddHandler _Controlador.Move_Foco, AddressOf Move_Foco_Proximo
    End Sub
    ''' <summary>
    ''' Recomputes whether Filial is mandatory each time the report type changes, after clearing any
    ''' error messages shown on the screen.
    ''' </summary>
    Private Sub Cbo_Tipo_Relatorio_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles Cbo_Tipo_Relatorio.SelectionChanged
        Dim Tela As Windows.UIElement = Me
        S9_Funcoes.Funcoes.Limpa_Mensagens_Erro(Tela)

        ' AndAlso binds tighter than OrElse, so this reads (corporate off AND analytic AND type is
        ' paid or payable) OR (synthetic AND type is paid). A synthetic paid-accounts report
        ' therefore requires Filial whatever the corporate setting is.
        If S9_Ambiente.Ambiente.Seguranca.Habilita_Corporate = False AndAlso _Controlador.Tipo_Relatorio = S9_Ambiente.Enumerador.Relatorios.Tipo_Relatorios_Contas.Analitico AndAlso (_Controlador.Tipo = S9_Ambiente.Enumerador.Relatorios.Tipo_Relatorios_Contas_A_Pagar.Analitico_Contas_Pagas OrElse _Controlador.Tipo = S9_Ambiente.Enumerador.Relatorios.Tipo_Relatorios_Contas_A_Pagar.Analitico_Contas_Pagar) OrElse (_Controlador.Tipo_Relatorio = S9_Ambiente.Enumerador.Relatorios.Tipo_Relatorios_Contas.Sintetico AndAlso _Controlador.Tipo = S9_Ambiente.Enumerador.Relatorios.Tipo_Relatorios_Contas_A_Pagar.Analitico_Contas_Pagas) Then
            Filial.Requerido = True

        Else
            Filial.Requerido = False
        End If

    End Sub

    Private Sub Botoes_Controle_Tela_PreviewMouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Botoes_Controle_Tela.PreviewMouseDoubleClick
        ' Marking the preview double-click as handled stops it from travelling further through the
        ' control-button area.
        e.Handled = True
    End Sub
    Private Sub Filial_Clicou_Lupa(ByVal sender As Object, ByVal e As JaltaRioControls.Clicou_LupaEventArgs) Handles Filial.Clicou_Lupa
        Foco = Filial
        ' The search is delegated to the controller's Filial detail object, which receives Filial
        ' and its current text; Foco is set first so focus can move on after the pick.
        _Controlador.Detalhe_Filial.Selecionar(Tela_Raiz, Tela_Em_Si, "Filiais - Busca", Filial, , Filial.Text, , , , , , , New Thickness(20, 40, 20, 20), Filial, False, False, 2)
    End Sub
    Private Sub Fornecedor_Clicou_Lupa(ByVal sender As System.Object, ByVal e As JaltaRioControls.Clicou_LupaEventArgs) Handles Fornecedor.Clicou_Lupa

        Foco = Fornecedor
        ' A fresh search screen is built on every click, with three layout templates, a supplier
        ' filter view and a new Cli_For controller.
        _Pesquisa_Fornecedor = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)("Fornecedores - Busca", {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"}, "Estilo_Expander_Busca_Financeiro", "Estilo_Borda_Externa_Financeiro", "Nome", New CustomerSupplierSearchFilterView(), Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, 1, New Classe_Cli_For(False, False), Nothing, Nothing, "", Nothing)

        ' Photos are searched only while the complete layout is active, and this handler keeps the
        ' flag in step whenever the user switches templates.
        AddHandler _Pesquisa_Fornecedor.Alterou_Template, Sub(send, Nome_Template) _Pesquisa_Fornecedor.Controlador.Pesquisar_Fotos = Nome_Template = "Busca_Completa_CliFor"

        ' Sets the same flag for the layout the search opens with, before any template change
        ' occurs.
        _Pesquisa_Fornecedor.Controlador.Pesquisar_Fotos = _Pesquisa_Fornecedor.Layout_Inicial = "Busca_Completa_CliFor"

        With _Pesquisa_Fornecedor.Controlador.Controlador_Filtro
            ' Clearing the filter first leaves no earlier flag set, so only active suppliers
            ' match, shown three records per page.
            .Limpar_Propriedades()
            .Tipo_Cliente = False
            .Tipo_Comissionado = False
            .Tipo_Outros = False
            .Tipo_Revendedor = False
            .Tipo_Fornecedor = True
            .Tipo_Funcionario = False
            .Todos_Ativo_Inativo = False
            .Ativo = True

            .Registros_Pagina = 3
        End With

        ' These minimums are also the targets the animations below grow this screen and the host
        ' window to.
        _Pesquisa_Fornecedor.MinHeight = 500
        _Pesquisa_Fornecedor.MinWidth = 900

        Dim Janela As Window = Janela_Responsavel
        Dim Elemento As FrameworkElement = Me

        ' Grows the height first; on completion it fixes the final height and, inside a
        ' JaltaRioJanela_Host, widens the window.
        S9_Funcoes.Modulo_Animacoes.Animar_Altura(Elemento, Elemento.ActualHeight, _Pesquisa_Fornecedor.MinHeight, , Tempo, 0,
                                                  Sub()
                                                      Elemento.Height = _Pesquisa_Fornecedor.MinHeight
                                                      If TypeOf Janela Is JaltaRioJanela_Host Then
                                                          Janela.Width = _Pesquisa_Fornecedor.MinWidth


                                                      End If
                                                  End Sub, False)

        ' Only when the width animation ends is the search opened, starting invisible and then
        ' faded in, so it appears after the screen has grown; inside a host window the window
        ' height is also set.
        S9_Funcoes.Modulo_Animacoes.Animar_Largura(Elemento, Elemento.ActualWidth, _Pesquisa_Fornecedor.MinWidth, , Tempo, 0,
                                                    Sub()
                                                        _Pesquisa_Fornecedor.Opacity = 0
                                                        _Pesquisa_Fornecedor.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, Fornecedor, Fornecedor.Text, New Thickness(10, 40, 10, 10), Fornecedor, False, True, True, True, True)
                                                        JaltaRio_Funcoes.Extensoes_Opacidade.Exibir(_Pesquisa_Fornecedor, Tempo, 0, Nothing, True)

                                                        Elemento.Width = _Pesquisa_Fornecedor.MinWidth
                                                        If TypeOf Janela Is JaltaRioJanela_Host Then
                                                            Janela.Height = _Pesquisa_Fornecedor.MinHeight

                                                        End If
                                                    End Sub, False)


    End Sub
    ''' <summary>
    ''' Shrinks the screen back to Tela_Raiz's minimum size whatever the outcome, before checking
    ''' for cancel.
    ''' </summary>
    Private Sub _Pesquisa_Fornecedor_Terminou_Pesquisa(ByVal Cancelado As Boolean, ByVal Entidade_Selecionada As Cli_For) Handles _Pesquisa_Fornecedor.Terminou_Pesquisa
        Dim Elemento As FrameworkElement = Me

        S9_Funcoes.Modulo_Animacoes.Animar_Altura(Elemento, Elemento.ActualHeight, Tela_Raiz.MinHeight, , Tempo, 0,
                                                   Sub()
                                                       Elemento.Height = Tela_Raiz.MinHeight


                                                   End Sub, True)
        S9_Funcoes.Modulo_Animacoes.Animar_Largura(Elemento, Elemento.ActualWidth, Tela_Raiz.MinWidth, , Tempo, 0,
                                                    Sub()
                                                        Elemento.Width = Tela_Raiz.MinWidth


                                                    End Sub, True)

        ' On cancel or with no supplier chosen, the detail values are left unchanged and focus is
        ' not moved.
        If Cancelado = True Or Entidade_Selecionada Is Nothing Then
            Exit Sub
        End If

        ' The key holds Codigo, the displayed text holds Nome and the value saved holds Ordem.
        _Controlador.Detalhe_Fornecedor.Valor_Chave = Entidade_Selecionada.Codigo
        _Controlador.Detalhe_Fornecedor.Valor_Detalhe = Entidade_Selecionada.Nome
        _Controlador.Detalhe_Fornecedor.Valor_Salvar = Entidade_Selecionada.Ordem

        Move_Foco_Proximo()


    End Sub

    Private Sub Centro_Custo_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Centro_Custo.Clicou_Lupa
        Foco = Centro_Custo
        _Controlador.Detalhe_Centro_Custo.Selecionar(Tela_Raiz, Tela_Em_Si, "Centros de Custos - Busca", Centro_Custo, , Centro_Custo.Text, , , , , , , New Thickness(20, 40, 20, 20), Centro_Custo, False, False, 2)
    End Sub

    Private Sub Departamento_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Departamento.Clicou_Lupa
        Foco = Departamento

        _Controlador.Detalhe_Departamento.Selecionar(Tela_Raiz, Tela_Em_Si, "Departamentos - Busca", Departamento, , Departamento.Text, , , , , , , New Thickness(20, 40, 20, 20), Departamento, False, False, 2)
    End Sub

    Private Sub Plano2_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Plano2.Clicou_Lupa
        Foco = Plano2

        _Controlador.Detalhe_Plano_2.Selecionar(Tela_Raiz, Tela_Em_Si, "Planos de Contas Nível 2 - Busca", Plano2, , Plano2.Text, , , , , , , New Thickness(20, 40, 20, 20), Plano2, False, False, 2)
    End Sub

    Private Sub Plano3_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Plano3.Clicou_Lupa
        Foco = Plano3

        _Controlador.Detalhe_Plano_3.Selecionar(Tela_Raiz, Tela_Em_Si, "Planos de Contas Nível 3 - Busca", Plano3, , Plano3.Text, , , , , , , New Thickness(20, 40, 20, 20), Plano3, False, False, 2)
    End Sub
    ''' <summary>
    ''' Loaded can fire more than once for the same element, and this flag keeps Inicializar and the
    ''' initial focus to the first time only.
    ''' </summary>
    Private _initialized As Boolean
    Private Sub Tela_Contas_A_Pagar_Relatorios_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        If _initialized Then Exit Sub
        _initialized = True

        _Controlador.Inicializar()
        Cbo_Tipo_Relatorio.Focus()
    End Sub

    Private Sub btnImprimir_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnImprimir.Click
        Imprimir()

    End Sub

    ''' <summary>
    ''' Async Sub with every exception caught inside, since nothing awaits it. The button stays
    ''' disabled during the await, which also blocks Ctrl+P from starting a second print. A Nothing
    ''' result skips the preview.
    ''' </summary>
    Private Async Sub Imprimir()

        Try
            btnImprimir.IsEnabled = False
            Dim Objects = Await _Controlador.Imprimir()
            If Objects IsNot Nothing Then
                _Controlador.Visualizar_Impressao(Objects, Tela_Raiz, Tela_Em_Si)
            End If
            btnImprimir.IsEnabled = True


        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco

            ' Each validation exception names the offending text box, and it is stored in Foco
            ' before the warning dialog is shown.
            Me.Foco = ex.Controle_TextBox

            btnImprimir.IsEnabled = True
            S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, , , False, , , , Me.btnImprimir, Nothing)

        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Corporate

            Me.Foco = ex.Controle_TextBox

            btnImprimir.IsEnabled = True
            S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, , , False, , , , Me.btnImprimir, Nothing)

        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Incorreto
            Me.Foco = ex.Controle_TextBox

            btnImprimir.IsEnabled = True

            S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, , , False, , , , Me.btnImprimir, Nothing)

        Catch ex As Exception
            btnImprimir.IsEnabled = True
            S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, , , False, , , , Me.btnImprimir, Nothing)
            Exit Sub
        End Try
    End Sub

    Private Sub Tela_Contas_Pagar_Fornecedor_Relatorio_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        ' Keys are assumed handled, and the flag is reset for every key this screen does not use,
        ' so those keep their normal behaviour.
        e.Handled = True

        ' Bitmask test, so Ctrl+Shift+P also counts as Ctrl+P.
        Dim Control As Boolean = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control

        Select Case e.Key

            Case Key.P
                If Control Then
                    If btnImprimir.IsEnabled Then
                        Imprimir()
                    End If
                Else
                    e.Handled = False
                End If

            Case Key.Escape
                ' Escape closes the screen through the control-button bar.
                Me.Botoes_Controle_Tela.Fechar()

            Case Else
                e.Handled = False

        End Select
    End Sub
    ''' <summary>
    ''' Does nothing when no lookup is pending; otherwise moves focus to the next element after Foco
    ''' and clears it.
    ''' </summary>
    Public Sub Move_Foco_Proximo()
        If Foco Is Nothing Then Exit Sub

        Dim request = New TraversalRequest(FocusNavigationDirection.Next)

        Foco.MoveFocus(request)
        Foco = Nothing

    End Sub

    Dim _dataHelpPopup As Ajuda_Data_Rel_Contas_Pagas
    Private Sub B_Ajuda_Data_Rel_Contas_Pagas_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Data_Rel_Contas_Pagas.MouseUp
        ' A new popup is created only when none exists or the last one is closed, so repeated
        ' clicks don't stack open popups.
        If _dataHelpPopup Is Nothing OrElse _dataHelpPopup.Situacao = JaltaRioPopup_Situacao.Fechado Then
            _dataHelpPopup = New Ajuda_Data_Rel_Contas_Pagas
            _dataHelpPopup.Mostrar(Me, Me.B_Ajuda_Data_Rel_Contas_Pagas, Nothing)
        End If

    End Sub

    Dim _filialHelpPopup As UC_Ajuda_Rel_Contas_Filial
    Private Sub B_Ajuda_Filial_Click(sender As Object, e As RoutedEventArgs) Handles B_Ajuda_Filial.Click
        If _filialHelpPopup Is Nothing OrElse _filialHelpPopup.Situacao = JaltaRioPopup_Situacao.Fechado Then
            _filialHelpPopup = New UC_Ajuda_Rel_Contas_Filial
            _filialHelpPopup.Mostrar(Me, Me.B_Ajuda_Filial, Nothing)
        End If
    End Sub

    Private Sub Data_Ate_Data_Selecionada_Changed(sender As Object, e As RoutedEventArgs) Handles Data_Ate.Data_Selecionada_Changed
        ' Choosing an end date clears the start date's error and warning, but only when an error
        ' message is present.
        If Not String.IsNullOrEmpty(Data_De.Mensagem_Erro) Then
            Data_De.Mensagem_Erro = ""
            Data_De.Mensagem_Atencao = ""
        End If

    End Sub
End Class
