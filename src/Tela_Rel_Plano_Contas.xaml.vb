' Drives a WPF screen that prints the chart-of-accounts report through a
' Classe_Plano_Contas_Relatorio controller, which is also the binding context. A print request, by
' button or Ctrl+P, asks the controller to search and then writes a log entry. The controller
' raises Pesquisa_Concluida when the search ends. On success, that handler shows the waiting
' screen. Its callback hops to a pool thread and queues OpenReport back onto the dispatcher, which
' opens the report with focus returning to the print button.
Imports System.Windows.Input
Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Funcoes
Imports S9_Ambiente
Imports JaltaRioControls
Imports JaltaRio_Classe_Dados


Public Class Tela_Rel_Plano_Contas
    ''' <summary>
    ''' WithEvents lets Controlador_Pesquisa_Concluida react to the search result raised by this
    ''' instance.
    ''' </summary>
    Private WithEvents Controlador As New Classe_Plano_Contas_Relatorio
    ''' <summary>
    ''' Used by both paths: the success handler shows it, and the print error path hides it.
    ''' </summary>
    Private Tela_Espera As New Espera_Circular

    Public Sub New()
        InitializeComponent()
        ' Bindings in the XAML resolve against the controller.
        Me.DataContext = Controlador
    End Sub

#Region "Controle Tela Modal"

    ''' <summary>
    ''' If the search throws, the log entry is skipped and the waiting screen is hidden in case it
    ''' was already shown.
    ''' </summary>
    Private Sub btnImprimir_Click() Handles btnImprimir.Click
        Try
            Controlador.Pesquisar_Plano_Contas()
            Dim msg As String = "Imprimiu relatório"
            Util.Log.Log.Escrever(Util.Log.Enum.Modulo.Relatorio, Util.Log.Enum.Telas.Relatorio_Financeiro_Plano_Contas, Util.Log.Enum.Acao_INTERMEDIARIO.Relatorio_Financeiro_Plano_Contas_Imprimir, msg)

        Catch ex As Exception
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message)
            Modulo_Animacoes.Ocultar_Tela(Tela_Espera)
        End Try
    End Sub

#End Region

#Region "Teclas de Atalho"

    ''' <summary>
    ''' Evento que verifica quando as teclas são pressionadas
    ''' </summary>
    Private Sub Tela_Rel_Plano_Contas_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown

        ' Keys are marked handled up front and released for further routing only when not
        ' consumed. Ctrl+P with a disabled print button stays handled, so it is swallowed.
        e.Handled = True
        Dim isCTRL_Pressed As Boolean = (System.Windows.Input.Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control

        Select Case e.Key
            'LETRA P
            Case Is = Key.P
                If isCTRL_Pressed Then
                    If btnImprimir.IsEnabled Then btnImprimir_Click()
                Else
                    e.Handled = False
                End If

                'BOTÃO ESC
            Case Is = Key.Escape
                Botoes_Controle_Tela.Fechar()

                'QUALQUER OUTRO BOTÃO
            Case Else
                e.Handled = False
        End Select

    End Sub

#End Region

#Region "Eventos da Tela"

    ''' <summary>
    ''' Evento que é executado ao carregar a tela
    ''' </summary>
    Private Sub Tela_Rel_Plano_Contas_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        ' Static keeps the flag across Loaded events, so cboCadastro gets focus only on the first
        ' load, not when the window loads again.
        Static _initialFocusSet As Boolean = False

        If _initialFocusSet Then Exit Sub
        _initialFocusSet = True

        '----------------------------------------------------------------------------------------------------------------------------------------
        cboCadastro.Focus()
        '----------------------------------------------------------------------------------------------------------------------------------------

    End Sub

#End Region

#Region "Boa Prática"

    'Evento que atualiza a tela caso seja executada uma pesquisa para o objeto
    Private Sub Controlador_Pesquisa_Concluida(sender As Object, e As Pesquisa_ConcluidaEventArgs) Handles Controlador.Pesquisa_Concluida

        e.Handled = True
        ' A failed search stops here, and closing the dialog moves focus to the next control.
        If e.Exception IsNot Nothing Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", e.Exception.Message, callback_opcional:=AddressOf MoveFocusNext)
            Exit Sub
        End If

        Dim logo As String = Ambiente.Filial_Atual.Instancia.Logotipo_Pequena

        Modulo_Animacoes.Exibir_Tela(Tela_Espera, Tela_Raiz, Tela_Em_Si, False, 100, 0, True, AddressOf AnimateScreenAsync, Nothing, True, Nothing)

    End Sub

    Private Sub MoveFocusNext()
        Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
    End Sub

    Private Async Sub AnimateScreenAsync()
        ' The queued work starts on a pool thread after the waiting screen is shown.
        Await Task.Run(AddressOf QueueOpenReport)
    End Sub

    Private Sub QueueOpenReport()
        ' Marshals OpenReport back to the dispatcher, because it touches UI elements.
        Me.Dispatcher.BeginInvoke(New UiCallback(AddressOf OpenReport))
    End Sub

    Private Sub OpenReport()
        Relatorio.Retorno_Foco = btnImprimir
        Controlador.Abrir_Relatorio()
    End Sub

    Private Sub Botoes_Controle_Tela_PreviewMouseDoubleClick(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Botoes_Controle_Tela.PreviewMouseDoubleClick
        ' The preview handler swallows double-clicks before they reach the control bar.
        e.Handled = True
    End Sub

#End Region

End Class
