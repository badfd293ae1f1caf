' Window that prints a stock report across several branches. The print click checks the Corporate
' licence and the branch count, shows a circular waiting screen and starts the controller's
' search. The result comes back through the controller's Pesquisa_Concluida event. On error that
' handler hides the waiting screen, and on success it shows the waiting screen again with
' StartAsyncDisplay as the callback. _Tela_Espera is shared by the click handler, its catch blocks
' and the completion handler. Ctrl+P prints and Escape closes the window.
Imports System.Windows
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports JaltaRioControls
Imports S9_Ambiente
Imports S9_Classe_Dados.Util
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Funcoes

Partial Public Class Tela_Rel_Varias_Filiais
    ''' <summary>
    ''' Fetched from Slider_Menu in the constructor; its Text_Filiais list is the branch count
    ''' checked before printing.
    ''' </summary>
    Private _UC_Rel_Varias_Filiais As UC_Rel_Varias_Filiais_Geral
    Private _UC_Rel_Varias_Filiais_Selecao As UC_Rel_Varias_Filiais_Selecoes
    ''' <summary>
    ''' WithEvents lets Controlador_Pesquisa_Concluida receive the search result; this object is
    ''' also the window's DataContext.
    ''' </summary>
    Public WithEvents Controlador As New S9_Classes.Classe_Estoque_Varias_Filiais_Relatorio
    ''' <summary>
    ''' Created anew on each print attempt, then hidden by the catch blocks or by the completion
    ''' handler.
    ''' </summary>
    Private _Tela_Espera As Espera_Circular


    ''' <summary>
    ''' Has no parameters so the Ctrl+P handler can call it directly.
    ''' </summary>
    Private Sub btnImprimir_Click() Handles btnImprimir.Click
        Dim Funcao_Foco As Object = Nothing

        ' Licence gate runs first, so without Corporate nothing is validated, searched or logged.
        If Not Ambiente.Seguranca.Habilita_Corporate Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Este relatório é exclusivo das versões Corporate / Corporate Plus.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Funcao_Foco, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        Try

            ' Zero and one branch give different messages and both stop; for example, one branch
            ' gets the second message, and two or more go on.
            If _UC_Rel_Varias_Filiais.Text_Filiais.Items.Count <= 0 Then
                Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Filial", "Adicione pelo menos duas filiais para imprimir o relatório.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Funcao_Foco, Nothing, "", TextAlignment.Center, False, True, False)
                Exit Sub
            ElseIf _UC_Rel_Varias_Filiais.Text_Filiais.Items.Count = 1 Then
                Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Filial", "Ao menos duas filiais devem ser escolhidas.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Funcao_Foco, Nothing, "", TextAlignment.Center, False, True, False)
                Exit Sub
            End If

            ' The waiting screen is shown before the search so later handlers have a screen to
            ' hide.
            _Tela_Espera = New Espera_Circular
            Modulo_Animacoes.Exibir_Tela(_Tela_Espera, Tela_Raiz, Tela_Em_Si, False, 100, 0, True, Nothing, Nothing, True, Nothing)

            ' The outcome arrives through Pesquisa_Concluida, not as a return value.
            Controlador.Pesquisar_Estoque()

            Dim Mensagem_Log = "Imprimiu relatório - " & JaltaRio_Funcoes.Ex_Enumeradores.Ler_Nome(Controlador.Tipo_Relatorio)
            Log.Log.Escrever(Log.Enum.Modulo.Gerador_Relatorios, Log.Enum.Telas.Rel_Varias_Filiais, Log.Enum.Acao_INTERMEDIARIO.Imprimir, Mensagem_Log)

        Catch ex As Campo_Incorreto
            ' Only this field name sends focus to the insert button after the dialog closes; other
            ' fields leave Funcao_Foco as Nothing.
            If ex.Nome_Campo = "Filial Acesso" Then
                Funcao_Foco = _UC_Rel_Varias_Filiais.btnInserir
            End If

            ' The dialog opens in the callback, after the waiting screen has faded out over 300.
            Modulo_Animacoes.Ocultar_Tela(_Tela_Espera, 300, 0, True, Sub()
                                                                      Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Funcao_Foco, Nothing, "", TextAlignment.Center, False, True, False)
                                                                  End Sub, False, Nothing)
        Catch ex As Exception
            Modulo_Animacoes.Ocultar_Tela(_Tela_Espera, 300, 0, True, Sub()
                                                                      Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Funcao_Foco, Nothing, "", TextAlignment.Center, False, True, False)
                                                                  End Sub, False, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Every key is marked handled up front and released again where not consumed, so plain P and
    ''' other keys still reach child controls.
    ''' </summary>
    Private Sub Tela_Rel_Varias_Filiais_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        e.Handled = True
        ' True whenever Ctrl is held, even if other modifiers are also held.
        Dim Control As Boolean = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control

        Select Case e.Key
            Case Key.P
                If Control Then
                    ' Checks the button's enabled state so the shortcut cannot print when the
                    ' button itself could not.
                    If Me.btnImprimir.IsEnabled Then
                        Me.btnImprimir_Click()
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

    ''' <summary>
    ''' Swallows double-clicks on the window's control buttons.
    ''' </summary>
    Private Sub Botoes_Controle_Tela_PreviewMouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles Botoes_Controle_Tela.PreviewMouseDoubleClick
        e.Handled = True
    End Sub


    Private Sub Tela_Rel_Varias_Filiais_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' The static flag persists across Loaded events, so focus moves only on the first load.
        Static Carregado As Boolean = False
        If Carregado Then Exit Sub

        Carregado = True
        MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
    End Sub


    Sub New()
        InitializeComponent()

        _UC_Rel_Varias_Filiais = Slider_Menu.Retorna_UserControl(Of UC_Rel_Varias_Filiais_Geral)()
        _UC_Rel_Varias_Filiais_Selecao = Slider_Menu.Retorna_UserControl(Of UC_Rel_Varias_Filiais_Selecoes)()
        ' Binds the window to the controller that performs the search.
        Me.DataContext = Controlador
    End Sub

    Private Sub Controlador_Pesquisa_Concluida(sender As Object, e As JaltaRio_Classe_Dados.Pesquisa_ConcluidaEventArgs) Handles Controlador.Pesquisa_Concluida
        e.Handled = True

        If e.Exception IsNot Nothing Then
            Modulo_Animacoes.Ocultar_Tela(_Tela_Espera, 300, 0, True, Sub()
                                                                      Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", e.Exception.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, btnImprimir, Nothing, "", TextAlignment.Center, False, True, False)
                                                                  End Sub, False, Nothing)
            Exit Sub
        End If

        ' On success the waiting screen is shown again, with StartAsyncDisplay passed as its
        ' callback.
        Modulo_Animacoes.Exibir_Tela(_Tela_Espera, Tela_Raiz, Tela_Em_Si, False, 300, 0, True, AddressOf StartAsyncDisplay, Nothing, True, Nothing)
    End Sub

    Private Sub MoveFocusNext()
        Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
    End Sub

    Private Sub QueueOpenReports()
        ' Queues OpenReportsOnUi on this window's dispatcher instead of running it inline.
        Me.Dispatcher.BeginInvoke(New UiCallback(AddressOf OpenReportsOnUi))
    End Sub

    Private Sub OpenReportsOnUi()
        ' Set before the reports open so focus can return to the print button.
        S9_Classes.Relatorio.Retorno_Foco = btnImprimir
        Controlador.Abrir_Relatorios()
    End Sub
End Class
