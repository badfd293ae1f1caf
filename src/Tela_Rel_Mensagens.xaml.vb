' Runs a message report for a date range and an optional funcionário, using a
' Classe_Mensagens_Relatorio controller that is also the screen's DataContext. The print button or
' Ctrl+P starts the query. Validation exceptions mark the matching date picker and show a dialog.
' The controller's Pesquisa_Concluida event then shows a spinner and opens the report preview on
' the dispatcher. The magnifier on the funcionário field opens a simple search popup, resizing
' this screen to fit it and back again, and the chosen record is written into
' Controlador.Detalhe_Funcionario.
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Threading
Imports System.Windows.Media.Animation
Imports S9_Funcoes
Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Ambiente
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports JaltaRioControls
Imports S9_Excecao
Imports S9_Email
Imports System.ComponentModel


Public Class Tela_Rel_Mensagens : Inherits JaltaRioTela_Acoplavel

#Region "Atributos"

    ''' <summary>
    ''' Declared WithEvents so the Terminou_Pesquisa handler attaches to whichever instance is
    ''' assigned; a new instance is built on every magnifier click.
    ''' </summary>
    Private WithEvents _Pesquisa_Funcionario As Tela_Busca_Simples(Of S9DbContext, S9_Classe_Dados.Funcionarios, S9_Classe_Dados.Funcionarios, S9_Classes.Classe_Funcionarios, Tela_Funcionarios)

    ''' <summary>
    ''' Bound as DataContext in the constructor; its Pesquisa_Concluida event drives the preview.
    ''' </summary>
    WithEvents Controlador As New S9_Classes.Classe_Mensagens_Relatorio

    ''' <summary>
    ''' Hidden in the generic error path of the print handler; the completion handler uses its own
    ''' local Espera_Circular instead.
    ''' </summary>
    Dim Tela_Espera As New Espera_Circular

#End Region

#Region "Construtor"

    Sub New()

        ' Esta chamada é exigida pelo designer.
        InitializeComponent()

        ' Adicione qualquer inicialização após a chamada a InitializeComponent().
        DataContext = Controlador

        ' Runs once per screen instance, after the controller has been bound as DataContext.
        Controlador.Adiciona_Pasta_Mensagens()

    End Sub

#End Region

#Region "Métodos"

    Private Sub btnImprimir_Click() Handles btnImprimir.Click
        ' Focus returns to the print button unless a date picker matched by field name below
        ' replaces it.
        Dim Controle_Foco As Object = btnImprimir
        Try
            ' Validation failures come back as the exceptions caught below; completion is handled
            ' in Controlador_Pesquisa_Concluida.
            Controlador.Pesquisa_Mensagens(False, 0)
        Catch ex As Excecoes.Validacao.Campo_Obrigatorio_Branco
            Dim Campo_Obrigatorio_Branco As Excecoes.Validacao.Campo_Obrigatorio_Branco = ex
            'Exibe o pop-up e seta o foco:
            Dim Msg = ex.Message
            ' Nome_Campo is matched against display names; any other name marks no picker and
            ' leaves focus on the button.
            Select Case Campo_Obrigatorio_Branco.Nome_Campo
                Case "Data Inicial"
                    Dtp_Entre.Mensagem_Erro = ex.Message
                    Controle_Foco = Dtp_Entre
                Case "Data Final"
                    Dtp_E.Mensagem_Erro = ex.Message
                    Controle_Foco = Dtp_E
            End Select
            ' The dialog receives Controle_Foco, so the picker marked above is the one handed to
            ' it as the focus target.
            Dim dlg = New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", Msg, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Dois, Nothing, _
                                  Controle_Foco, False, "", True, False)


        Catch ex As Excecoes.Validacao.Campo_Incorreto
            Dim Campo_Incorreto As Excecoes.Validacao.Campo_Incorreto = ex
            'Exibe o pop-up e seta o foco:
            Dim Msg = ex.Message
            ' Only "Data Inicial" is mapped for an incorrect value; any other field still shows
            ' the dialog but marks no picker.
            Select Case Campo_Incorreto.Nome_Campo
                Case "Data Inicial"
                    Dtp_Entre.Mensagem_Erro = ex.Message
                    Controle_Foco = Dtp_Entre
            End Select
            Dim dlg = New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", Msg, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Dois, Nothing, _
                                  Controle_Foco, False, "", True, False)
        Catch ex As Exception

            ' Any other exception shows an "Erro" dialog and hides the screen-level wait indicator
            ' with the same 300 value used for the spinner elsewhere.
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Dois, Nothing, Controle_Foco, Nothing, "", TextAlignment.Center, False, True, False)
            'Esconde a tela de espera:
            Modulo_Animacoes.Ocultar_Tela(Tela_Espera, 300, 0, True, Nothing, False, Nothing)

        End Try
    End Sub

    'Tratamento para quando a pesquisa terminar:
    Private Sub Controlador_Pesquisa_Concluida(sender As Object, e As Pesquisa_ConcluidaEventArgs) Handles Controlador.Pesquisa_Concluida

        'É preciso setar a propriedade "Handled" como True, para "matar" o evento no JaltaRio, para a tela (sub) não ser chamada novamente.
        e.Handled = True

        ' When the controller reports an exception, no spinner is shown; closing the dialog moves
        ' focus to the next focusable element.
        If e.Exception IsNot Nothing Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", e.Exception.Message, Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Dois, Nothing, Nothing, Sub() MoveFocus(New System.Windows.Input.TraversalRequest(Input.FocusNavigationDirection.Next)), "", TextAlignment.Center, False, True, False)

        Else

            'Exibe a tela de espera.
            Dim Spinner As New Espera_Circular
            ' The callback is passed to Exibir_Tela and runs once the spinner's show animation has
            ' finished.
            Dim _Callback As S9_Funcoes.Animacoes.Opacidade_CallBack

            ' Task.Run only queues work with Dispatcher.BeginInvoke, so the Await completes as
            ' soon as that work is queued, and the spinner may start hiding before
            ' Abrir_Relatorios has run.
            _Callback = Async Sub()

                            'Exibe o preview:
                            Await Task.Run(Sub()
                                               Dispatcher.BeginInvoke(New UiCallback(Sub()
                                                                                         ' Set before opening so the preview knows to return
                                                                                         ' focus to the print button.
                                                                                         Relatorio.Retorno_Foco = btnImprimir
                                                                                         Controlador.Abrir_Relatorios()
                                                                                     End Sub))
                                           End Sub)

                            'Esconde a tela de espera:
                            Modulo_Animacoes.Ocultar_Tela(Spinner, 300, 0, True, Nothing, False, Nothing)

                        End Sub

            'Exibe a tela de espera:
            Modulo_Animacoes.Exibir_Tela(Spinner, Tela_Raiz, Tela_Em_Si, False, 300, 0, True, _Callback, Nothing, True, Nothing)

        End If

    End Sub

    Private Sub Tela_Mensagens_Relatorio_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' Handled defaults to True, and every branch that does not consume the key resets it to
        ' False so the key keeps bubbling.
        e.Handled = True

        ' Tests only the Control bit, so Ctrl+Shift+P or Ctrl+Alt+P also count as Ctrl+P.
        Dim CTRL_Pressionado As Boolean = (System.Windows.Input.Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control

        Select Case e.Key

            Case Key.P
                If CTRL_Pressionado Then

                    ' The shortcut respects the button's enabled state, so it cannot start a query
                    ' the UI has disabled.
                    If Me.btnImprimir.IsEnabled Then
                        btnImprimir_Click()
                    End If

                Else
                    e.Handled = False
                End If

            Case Key.Escape
                ' Escape closes the screen through the same control the title buttons use.
                Botoes_Controle_Tela.Fechar()

            Case Else
                e.Handled = False

        End Select

    End Sub

    Private Sub Tela_Mensagens_Relatorio_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' A Static local in an instance method keeps its value per instance, so focus is moved
        ' only on this screen's first Loaded, even if it is re-added to the tree later.
        Static _focusMoved As Boolean = False

        If _focusMoved Then

            Exit Sub

        Else

            _focusMoved = True

        End If

        ' Moves focus from the screen itself into its first focusable child.
        MoveFocus(New System.Windows.Input.TraversalRequest(Input.FocusNavigationDirection.Next))

    End Sub

#End Region

#Region "Códigos Pop-up"

#Region "Métodos"

    ''' <summary>
    ''' Tratamento da busca do Funcionario
    ''' </summary>
    Private Sub Funcionario_Busca_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Funcionario_Busca.Clicou_Lupa

        ' Three template names are offered, and OnTemplateChanged keys photo loading on the third
        ' of them.
        _Pesquisa_Funcionario = New Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)("Funcionários - Busca",
                                                                         {"Busca_Simples_Funcionarios", "Busca_Media_Funcionarios", "Busca_Completa_Funcionarios"}, "Estilo_Expander_Busca_Escritorio",
                                                                         "Estilo_Borda_Externa_Escritorio", "Nome", New Tela_Funcionarios_Busca_Filtro, Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False,
                                                                         Ambiente.Versao_Shop.Nenhum, New Classe_Funcionarios(False, False), Nothing, Nothing, "", Nothing)

        ' Attached to each new popup, because _Pesquisa_Funcionario is replaced on every click.
        AddHandler _Pesquisa_Funcionario.Alterou_Template, AddressOf OnTemplateChanged

        ' The popup's filter shows three records per page.
        With _Pesquisa_Funcionario.Controlador.Controlador_Filtro
            'Alterando o número de registros por página:
            .Registros_Pagina = 3

        End With

        ' Captured into locals so the animation callbacks below can use them.
        Dim Owner As Window = Janela_Responsavel
        Dim Element As FrameworkElement = Me

        Dim _Callback As S9_Funcoes.Animacoes.Opacidade_CallBack

        ' Runs after the height animation: it fixes the final height, and for a host window it
        ' also sets the width.
        _Callback = Sub()

                        Element.Height = _Pesquisa_Funcionario.Altura_Minima

                        ' The owner window is resized only when it is a JaltaRioJanela_Host. Any
                        ' other host keeps its size.
                        If TypeOf Owner Is JaltaRioJanela_Host Then
                            Owner.Width = _Pesquisa_Funcionario.Largura_Minima
                        End If

                    End Sub

        Animar_Altura(Element, Element.ActualHeight, _Pesquisa_Funcionario.Altura_Minima, Nothing, 100, 0, _Callback, False)

        ' Runs after the width animation: it opens and fades in the popup starting from the
        ' field's current text, then fixes the element width and, for a host window, the height.
        _Callback = Sub()

                        _Pesquisa_Funcionario.Opacity = 0

                        _Pesquisa_Funcionario.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, Dtp_Entre, Funcionario_Busca.Text, New Thickness(30, 25, 30, 25), Funcionario_Busca, False, True, True, True, True)

                        _Pesquisa_Funcionario.Exibir(100, 0, Nothing, True)

                        Element.Width = _Pesquisa_Funcionario.Largura_Minima

                        If TypeOf Owner Is JaltaRioJanela_Host Then
                            Owner.Height = _Pesquisa_Funcionario.Altura_Minima
                        End If

                    End Sub

        Animar_Largura(Element, Element.ActualWidth, _Pesquisa_Funcionario.Largura_Minima, Nothing, 100, 0, _Callback, False)

        'Iniciando 7 segundos para termos uma AutoComplete do campo:
        Funcionario_Busca.Reseta_7_Segundos()


    End Sub

    'Trata quando clicar na Lupa do Popup de Funcionario:
    Private Sub _Pesquisa_Funcionario_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As S9_Classe_Dados.Funcionarios) Handles _Pesquisa_Funcionario.Terminou_Pesquisa

        ' Passed as the fifth animation argument, the same 100 used when the popup was opened.
        Dim Progresso As Decimal = 100

        Dim _Janela_Responsavel As Window = Janela_Responsavel
        Dim Element As FrameworkElement = Me
        Dim _Callback As S9_Funcoes.Animacoes.Opacidade_CallBack

        _Callback = Sub()

                        Element.Height = Tela_Raiz.MinHeight

                    End Sub

        ' The screen shrinks back to Tela_Raiz's minimum size whether the search was cancelled or
        ' confirmed.
        Animar_Altura(Element, Element.ActualHeight, Tela_Raiz.MinHeight, Nothing, Progresso, 0, _Callback, True)

        _Callback = Sub()

                        Element.Width = Tela_Raiz.MinWidth

                    End Sub

        Animar_Largura(Element, Element.ActualWidth, Tela_Raiz.MinWidth, Nothing, Progresso, 0, _Callback, True)

        If Not Cancelado Then

            ' A confirmed search with no selected record leaves the funcionário detail unchanged.
            If Entidade_Selecionada Is Nothing Then Exit Sub

            ' Ordem, Codigo and Apelido go to Valor_Salvar, Valor_Chave and Valor_Detalhe while
            ' Desabilita_Buscas is True, and the flag is set back to False afterwards.
            With Controlador.Detalhe_Funcionario
                .Desabilita_Buscas = True
                .Valor_Salvar = Entidade_Selecionada.Ordem
                .Valor_Chave = Entidade_Selecionada.Codigo
                .Valor_Detalhe = Entidade_Selecionada.Apelido
                .Desabilita_Buscas = False
            End With

        End If

    End Sub

    'Trata quando alterar o Template da busca:
    Private Sub OnTemplateChanged(send As Object, Nome_Template As String)


        ' Photos are searched only with the complete template; switching to the simple or medium
        ' template turns them off again.
        _Pesquisa_Funcionario.Controlador.Pesquisar_Fotos = Nome_Template = "Busca_Completa_Funcionarios"

    End Sub

#End Region

#End Region

    Private Sub Botoes_Controle_Tela_PreviewMouseDoubleClick(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Botoes_Controle_Tela.PreviewMouseDoubleClick


        ' Marking the tunnelling preview event as handled keeps the double-click from reaching the
        ' control buttons and from raising the bubbling event.
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Only a change of the end date runs this; it clears error and attention text on both pickers,
    ''' but each picker is cleared only when it has an error message, so attention text on its own
    ''' stays.
    ''' </summary>
    Private Sub Dtp_E_Data_Selecionada_Changed(sender As Object, e As RoutedEventArgs) Handles Dtp_E.Data_Selecionada_Changed

        'Limpando as mensagens quando digitar
        If Not String.IsNullOrEmpty(Dtp_E.Mensagem_Erro) Then
            'Atribuindo nada as mensagens e escondendo o campo:
            Dtp_E.Mensagem_Erro = ""
            Dtp_E.Mensagem_Atencao = ""
        End If
        If Not String.IsNullOrEmpty(Dtp_Entre.Mensagem_Erro) Then
            Dtp_Entre.Mensagem_Erro = ""
            Dtp_Entre.Mensagem_Atencao = ""
        End If

    End Sub

End Class
