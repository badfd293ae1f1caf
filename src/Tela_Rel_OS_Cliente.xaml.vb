' Drives a dockable WPF screen for the client service-order report. The constructor creates a
' Classe_OS_Cliente_Relatorio, binds it as the DataContext and fills its situation and order-type
' lists. The branch and client lookups write their choice into the controller's detail objects.
' The client lookup first animates the screen to the size of a new search panel, and shrinks it
' back when the search ends. Printing calls Pesquisar_OS_Cliente, which either throws validation
' errors that flag a date field or later raises Pesquisa_Concluida, whose handler shows a wait
' screen and opens the report.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classe_Dados.Util.Log
Imports S9_Utilitarios_Dados
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports JaltaRioControls
Imports Enum_Modulo = S9_Classe_Dados.Util.Log.Enum.Modulo
Imports Enum_Telas = S9_Classe_Dados.Util.Log.Enum.Telas
Imports Enum_Acao_INTERMEDIARIO = S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO

Public Class Tela_Rel_OS_Cliente : Inherits JaltaRioControls.JaltaRioTela_Acoplavel

    ''' <summary>
    ''' Declared WithEvents so that Controlador_Pesquisa_Concluida receives the controller's
    ''' completion event; it is also the DataContext for every binding on the screen.
    ''' </summary>
    Public WithEvents Controlador As Classe_OS_Cliente_Relatorio

    ''' <summary>
    ''' A new search screen is assigned on every client lookup click, and WithEvents moves the
    ''' Terminou_Pesquisa handler to whichever instance is current.
    ''' </summary>
    Private WithEvents _Pesquisa_Cliente As Tela_Busca_Simples(Of S9DbContext, Cli_For, View_Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)


#Region "Métodos"

    Public Sub New

        ' O método sub New é chamado assim que a tela é instanciada, logo ele será chamado toda vez que a tela é inicializada

        Controlador = New Classe_OS_Cliente_Relatorio

        InitializeComponent()

        ' Realiza o binding da Classe_OS_Cliente_Relatorio com o Datacontext da tela

        DataContext = Controlador

        ' These run after the DataContext is set, so the bindings already point at the controller
        ' when its lists are filled.
        Controlador.Adiciona_Situacao()
        Controlador.Adiciona_Tipo_OS()

    End Sub

    ''' <summary>
    ''' The key is marked handled up front and set back to unhandled for every case that is not
    ''' consumed, so only Ctrl+P and Escape stop routing.
    ''' </summary>
    Private Sub Tela_Rel_OS_Cliente_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' Evento que verifica se alguma tecla de atalho foi pressionada.

        e.Handled = True
        ' The bitwise And tests only the Control flag, so Ctrl+Shift+P also counts as Ctrl+P.
        Dim Ctrl As Boolean = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control

        Select Case e.Key

            Case Key.P
                If Ctrl Then
                    ' The shortcut prints only while the button is enabled, so it follows the same
                    ' state as the button.
                    If btnImprimir.IsEnabled Then btnImprimir_Click()
                Else
                    ' A plain P is left unhandled so it can still be typed into the text fields.
                    e.Handled = False
                End If
            Case Key.Escape
                Botoes_Controle_Tela.Fechar()
            Case Else
                e.Handled = False

        End Select
    End Sub

    ''' <summary>
    ''' A Static local in an instance method is kept per instance, so focus moves to Text_Filial
    ''' only on the first Loaded event and later loads leave focus where it is.
    ''' </summary>
    Private Sub Tela_Rel_OS_Cliente_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Static Flag As Boolean = False

        ' Este evento é chamado toda vez que a tela for carregada

        If Flag Then Exit Sub

        Flag = True

        Text_Filial.Focus()

    End Sub

    ''' <summary>
    ''' Double-clicks on the control bar pass through only while the screen is docked; when it is
    ''' undocked, they are swallowed here.
    ''' </summary>
    Private Sub Botoes_Controle_Tela_PreviewMouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles Botoes_Controle_Tela.PreviewMouseDoubleClick
        If Not Acoplado Then
            e.Handled = True
            Exit Sub
        End If

        e.Handled = False

    End Sub

#End Region

#Region "Eventos da Tela"
#Region "Lupa Filial"

    ''' <summary>
    ''' The current Text_Filial text is passed as the initial search term, and the selection is
    ''' written to Controlador.Detalhe_Filial.
    ''' </summary>
    Private Sub Text_Filial_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) _
        Handles Text_Filial.Clicou_Lupa

        ' Este evento é chamado no click da lupa.
        ' O evento chama a tela de busca de Filial para que seja feita a pesquisa por Filial.
        ' Os parâmetros passados são referentes ao ambiente de busca da tela de busca.

        Controlador.Detalhe_Filial.Selecionar(
            Tela_Raiz, Tela_Em_Si,
            "Filiais - Busca",
            Text_Cliente, Nothing, Text_Filial.Text,
            Nothing,
            Nothing, Nothing,
            "", Nothing, Nothing,
            Nothing, Text_Filial,
            False, False,
            Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0,
            True, True, True, "")

    End Sub

#End Region
#Region "Lupa Cliente"

    ''' <summary>
    ''' Each click builds a fresh search screen, and the handlers and filters below are set on that
    ''' new instance.
    ''' </summary>
    Private Sub Text_Cliente_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) _
        Handles Text_Cliente.Clicou_Lupa

        ' Este evento é o chamado no click da Lupa do Cliente.

        _Pesquisa_Cliente = New Tela_Busca_Simples(Of S9DbContext, Cli_For, View_Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For) _
                                ("Clientes - Busca",
                                 {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"},
                                 "Estilo_Expander_Busca_Movimento",
                                 "Estilo_Borda_Externa_Movimento",
                                 "Nome", New CustomerSupplierSearchFilterView(),
                                 Nothing, Nothing, False, False, Nothing, "",
                                 "Últimos Acessados", Nothing, True, Nothing, False,
                                 Ambiente.Versao_Shop.Completa, New Classe_Cli_For_Movimento(),
                                 Nothing, Nothing, "", Nothing)

        _Pesquisa_Cliente.Controlador.Controlador_Filtro = New Classe_Configuracoes_Filtros_Cli_For(False, "Cli_For")
        With _Pesquisa_Cliente.Controlador.Controlador_Filtro
            .Tipo_Cliente = True
            .Tipo_Comissionado = False
            .Tipo_Outros = False
            .Tipo_Revendedor = False
            .Tipo_Fornecedor = False
            .Tipo_Funcionario = False
            .Todos_Ativo_Inativo = False
            .Ativo = True
        End With

        ' Photo search is on only for the "Busca_Completa_CliFor" template. This handler follows
        ' template changes, and the assignment below covers the initial layout.
        AddHandler _Pesquisa_Cliente.Alterou_Template,
            Sub(send As Object, Nome_Template As String)
                _Pesquisa_Cliente.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_CliFor")
            End Sub

        _Pesquisa_Cliente.Controlador.Pesquisar_Fotos = (_Pesquisa_Cliente.Layout_Inicial = "Busca_Completa_CliFor")

        ' Captured locally for use in the animation completion callbacks.
        Dim Janela As Window = Janela_Responsavel
        Dim Tela As FrameworkElement = Me

        ' The height is animated first. The completion sets the final size directly and resizes
        ' the host window only when it is a JaltaRioJanela_Host.
        Modulo_Animacoes.Animar_Altura(Tela,
                                       CInt(Tela.ActualHeight),
                                       CInt(_Pesquisa_Cliente.Altura_Minima), Nothing,
                                       100, 0,
                                       Sub()
                                           Tela.Height = _Pesquisa_Cliente.Altura_Minima
                                           If TypeOf Janela Is JaltaRioJanela_Host Then
                                               Janela.Width = _Pesquisa_Cliente.Largura_Minima
                                           End If
                                       End Sub, False)

        ' When the height and width completions have both run, the screen's height and width and,
        ' for a JaltaRioJanela_Host, the window's width and height are all set to the panel's
        ' minimum size.
        Modulo_Animacoes.Animar_Largura(Tela,
                                        CInt(Tela.ActualWidth),
                                        CInt(_Pesquisa_Cliente.Largura_Minima), Nothing,
                                        100, 0,
                                        Sub()
                                            ' The panel is made invisible before Abrir_Selecao
                                            ' attaches it, so that Exibir can fade it in over 100
                                            ' from zero opacity.
                                            _Pesquisa_Cliente.Opacity = 0
                                            _Pesquisa_Cliente.Abrir_Selecao(
                                                Tela_Raiz,
                                                Tela_Em_Si,
                                                Data_De,
                                                Text_Cliente.Text,
                                                New Thickness(10, 40, 10, 10),
                                                Text_Cliente,
                                                False, True, True, True, True)
                                            Extensoes_Opacidade.Exibir(_Pesquisa_Cliente, 100, 0, Nothing, True)
                                            Tela.Width = _Pesquisa_Cliente.Largura_Minima
                                            If TypeOf Janela Is JaltaRioJanela_Host Then
                                                Janela.Height = _Pesquisa_Cliente.Altura_Minima
                                            End If
                                        End Sub, False)
    End Sub

    ''' <summary>
    ''' The screen is animated back to Tela_Raiz's minimum size whether or not the search was
    ''' cancelled. Only a search that was not cancelled and has a selected entity updates the client
    ''' detail.
    ''' </summary>
    Private Sub _Pesquisa_Cliente_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As View_Cli_For_Movimento) _
        Handles _Pesquisa_Cliente.Terminou_Pesquisa

        ' Este evento é chamado no termino da pesquisa com lupa.
        ' Caso a pesquisa não tenha sido cancelada, será retornada uma entidade Cli_For.

        Dim Espera As Decimal = 100

        Dim Janela As Window = Janela_Responsavel
        Dim Tela As FrameworkElement = Me

        Modulo_Animacoes.Animar_Altura(Tela,
                                       CInt(Tela.ActualHeight),
                                       CInt(Tela_Raiz.MinHeight), Nothing,
                                       CInt(Espera), 0,
                                       Sub() Tela.Height = Tela_Raiz.MinHeight, True)

        Modulo_Animacoes.Animar_Largura(Tela,
                                        CInt(Tela.ActualWidth),
                                        CInt(Tela_Raiz.MinWidth), Nothing,
                                        CInt(Espera), 0,
                                        Sub() Tela.Width = Tela_Raiz.MinWidth, True)

        If Cancelado Then Exit Sub

        If Entidade_Selecionada Is Nothing Then Exit Sub

        ' The flag is True while the order, code and name are written into the client detail, and
        ' it is cleared afterwards.
        Controlador.Detalhe_Cliente.Desabilita_Buscas = True
        Controlador.Detalhe_Cliente.Valor_Salvar = Entidade_Selecionada.Ordem
        Controlador.Detalhe_Cliente.Valor_Chave = Entidade_Selecionada.Codigo
        Controlador.Detalhe_Cliente.Valor_Detalhe = Entidade_Selecionada.Nome
        Controlador.Detalhe_Cliente.Desabilita_Buscas = False
    End Sub


#End Region


#Region "Botão Imprimir"
    ''' <summary>
    ''' Pesquisar_OS_Cliente only starts the search, and the report itself opens from
    ''' Controlador_Pesquisa_Concluida. The log entry is written only when that call throws nothing.
    ''' </summary>
    Private Sub btnImprimir_Click() Handles btnImprimir.Click

        Dim Ctrl As Object = Nothing
        Dim Msg As String = ""

        Try

            Controlador.Pesquisar_OS_Cliente()

            Dim Mensagem As String = "Imprimiu relatório"
            Log.Escrever(Enum_Modulo.Movimento, Enum_Telas.Relatório___OS_do_Cliente, Enum_Acao_INTERMEDIARIO.Imprimir_Outros, Mensagem)

        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco

            ' A blank required field named "Data Inicial" or "Data Final" marks Data_De or
            ' Data_Ate. Any other name leaves Ctrl as Nothing, so the dialog receives no control.
            Select Case ex.Nome_Campo

                Case "Data Inicial"

                    Ctrl = Data_De
                    Data_De.Mensagem_Erro = ex.Message

                Case "Data Final"

                    Ctrl = Data_Ate
                    Data_Ate.Mensagem_Erro = ex.Message

            End Select

            Msg = ex.Message

            ' The flagged control, or Nothing, goes to the dialog as a UIElement.
            Dialogo.Exibir(
                    Tela_Raiz, Tela_Em_Si, "Atenção", Msg, Nothing, Nothing, False, "",
                   Tamanhos_Dialogo_Modal.Small, Nothing, CType(Ctrl, UIElement), Nothing, "", TextAlignment.Center, False, True, False)

        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Incorreto

            ' For an incorrect field, the same two names map to the conclusion date pickers
            ' instead of the start and end dates.
            Select Case ex.Nome_Campo
                Case "Data Inicial"

                    Ctrl = Data_De_Conclusao
                    Data_De_Conclusao.Mensagem_Erro = ex.Message

                Case "Data Final"

                    Ctrl = Data_Ate_Conclusao
                    Data_Ate_Conclusao.Mensagem_Erro = ex.Message

            End Select

            Msg = ex.Message

            Dialogo.Exibir(
                        Tela_Raiz, Tela_Em_Si, "Atenção", Msg, Nothing, Nothing, False, "",
                      Tamanhos_Dialogo_Modal.Small, Nothing, CType(Ctrl, UIElement), Nothing, "", TextAlignment.Center, False, True, False)

        Catch ex As Exception

            ' Any other failure shows its message under the title "Erro", with no control
            ' attached.
            Dialogo.Exibir(
                        Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, "",
                      Tamanhos_Dialogo_Modal.Small, Nothing, Nothing, Nothing, "", TextAlignment.Center, False, True, False)
        End Try

    End Sub

#End Region


    ''' <summary>
    ''' Marks the event handled. A completion that carries an exception shows it and, through the
    ''' dialog's callback, moves focus to the next element.
    ''' </summary>
    Private Sub Controlador_Pesquisa_Concluida(sender As Object, e As Pesquisa_ConcluidaEventArgs) _
        Handles Controlador.Pesquisa_Concluida

        e.Handled = True

        If e.Exception IsNot Nothing Then

            Dialogo.Exibir(
                Tela_Raiz, Tela_Em_Si, "Atenção", e.Exception.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Small, Nothing,
                Nothing,
                Sub() Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next)),
                "", TextAlignment.Center, False, True, False)

            Exit Sub
        End If


        ' On success, a circular wait screen is shown over 300. Its callback starts a task whose
        ' only work is to queue Abrir_Relatorio back onto the Dispatcher, so the report opens on
        ' the UI thread after the wait screen appears.
        Dim Tela_Espera As New Espera_Circular

        Modulo_Animacoes.Exibir_Tela(Tela_Espera, Tela_Raiz, Tela_Em_Si, False, 300, 0, True,
                                     Async Sub()
                                         Await Task.Factory.StartNew(
                                             Sub()
                                                 Dispatcher.BeginInvoke(New UiCallback(
                                                     Sub()
                                                         ' Set before the report opens, so that the report
                                                         ' has btnImprimir as its Retorno_Foco.
                                                         Relatorio.Retorno_Foco = btnImprimir
                                                         Controlador.Abrir_Relatorio()
                                                     End Sub))
                                             End Sub)
                                     End Sub,
                                     Nothing, True, Nothing)

    End Sub

    ''' <summary>
    ''' The Static popup is kept per instance. A new one is created and shown only when none exists
    ''' or the previous one is closed, so repeated clicks never open a second popup while one is
    ''' still open.
    ''' </summary>
    Private Sub B_Ajuda_Os_Cliente_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Os_Cliente.MouseUp
        Static Ajuda As Ajuda_Rel_Os_Cliente

        If Ajuda Is Nothing OrElse Ajuda.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then
            Ajuda = New Ajuda_Rel_Os_Cliente
            Ajuda.Mostrar(Me, B_Ajuda_Os_Cliente, Nothing)
        End If
    End Sub
#End Region
End Class
