' Runs a report screen whose print action starts a search on the controller,
' Classe_Compromissos_Relatorio. The controller answers through its Pesquisa_Concluida event. On
' failure a dialog shows the error; on success the wait screen is shown with ShowScreenAsync,
' which hands OpenReports back to the UI dispatcher to open the reports. Required-field validation
' errors for the two date pickers are shown on the matching picker. Ctrl+P and Escape act as
' shortcuts for printing and closing.
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Documents
Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Funcoes
Imports S9_Classes.Relatorio
Imports JaltaRio_Classe_Dados
Imports System.Windows.Media.Animation
Imports S9_Excecao

Public Class Tela_Rel_Compromissos

#Region "Objetos Independentes da Arquitetura"

#Region "Tela de Espera"

    ''' <summary>
    ''' Shared wait screen: shown after a successful search and hidden again only in the print
    ''' handler's general-exception path.
    ''' </summary>
    Dim Tela_Espera As New Espera_Circular

#End Region

#End Region

#Region "Objetos Ligados a Arquivos Externos"

#Region "Objetos Ligados ao Controlador"

#Region "Controlador"

    ''' <summary>
    ''' WithEvents lets this screen handle the controller's Pesquisa_Concluida event; the
    ''' constructor also makes it the DataContext.
    ''' </summary>
    Public WithEvents Controlador As New Classe_Compromissos_Relatorio

#End Region

#End Region

#End Region

#Region "Eventos Vindos do Controlador"

#Region "Pesquisar"

    ''' <summary>
    ''' Any exception carried in the event args is shown in a dialog, with MoveFocusNext passed to
    ''' it, and the wait screen is not shown.
    ''' </summary>
    Private Sub Controlador_Pesquisa_Concluida(sender As Object, e As Pesquisa_ConcluidaEventArgs) Handles Controlador.Pesquisa_Concluida

        e.Handled = True

        If Not e.Exception Is Nothing then

            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", e.Exception.Message, nothing, nothing, false, "", Tamanhos_Dialogo_Modal.Dialogo_Pequeno, Nothing, Nothing, AddressOf MoveFocusNext, "", TextAlignment.Center, False, True, False)

            Return

        End if

        ' This runs only when the search raised no exception. ShowScreenAsync is passed as
        ' the callback for the wait screen.
        Exibir_Tela(Tela_Espera, Tela_Raiz, Tela_Em_Si, False, 300, 0, True, AddressOf ShowScreenAsync, Nothing, True, Nothing)

    End Sub

#End Region

#End Region

#Region "Propriedades do TX TextControl"

#End Region

#Region "Construtores"

    Sub New()

        Me.InitializeComponent()

        ' XAML bindings on this screen resolve against the controller.
        Me.DataContext = Controlador

    End Sub

#End Region

#Region "Metodos"

#Region "Focar"

    Private Sub MoveFocusNext()

        Me.MoveFocus(New System.Windows.Input.TraversalRequest(System.Windows.Input.FocusNavigationDirection.Next))

    End Sub

#End Region

#Region "Relatorio"

    Private Async Sub ShowScreenAsync()

        ' The await finishes once OpenReports is queued, not once the reports have opened.
        Await Task.Run(AddressOf OpenReportsOnDispatcher)

    End Sub

    Private Sub OpenReportsOnDispatcher()

        ' BeginInvoke queues OpenReports asynchronously on the UI thread, where btnImprimir and
        ' the controller's UI work are allowed.
        Me.Dispatcher.BeginInvoke(New UiCallback(AddressOf OpenReports))

    End Sub

    Private Sub OpenReports()

        ' Set before Abrir_Relatorios, so the print button is already in place as Retorno_Foco
        ' when the reports open.
        Relatorio.Retorno_Foco = btnImprimir
        Controlador.Abrir_Relatorios()

    End Sub

#End Region

#Region "Imprimir"

    ''' <summary>
    ''' Only starts the search; its result arrives later through Controlador_Pesquisa_Concluida.
    ''' </summary>
    Private Sub btnImprimir_Click() Handles btnImprimir.Click

    Dim ArquivoRetorno As String

        Dim ctlTratamentoErro As Object = Nothing
        ArquivoRetorno = ""

        Try
            Controlador.Pesquisar_Compromissos()

        Catch exCampo As Excecoes.Validacao.Campo_Obrigatorio_Branco

            ' For example, a missing "Data Final" puts the message on Dtp_E and passes Dtp_E to
            ' the dialog. Any other field name leaves ctlTratamentoErro as Nothing.
            Select Case exCampo.Nome_Campo

                Case "Data Inicial"

                    ctlTratamentoErro = Dtp_Entre
                    Dtp_Entre.Mensagem_Erro = exCampo.Message

                Case "Data Final"

                    ctlTratamentoErro = Dtp_E
                    Dtp_E.Mensagem_Erro = exCampo.Message

            End Select

            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", exCampo.Message, nothing, nothing, false, "", Tamanhos_Dialogo_Modal.Dialogo_Pequeno, Nothing, ctlTratamentoErro, Nothing, "", TextAlignment.Center, False, True, False)

        Catch ex As Exception

            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, nothing, nothing, false, "", Tamanhos_Dialogo_Modal.Dialogo_Pequeno, Nothing, ctlTratamentoErro, Nothing, "", TextAlignment.Center, False, True, False)

            Ocultar_Tela(Tela_Espera, 300, 0, True, Nothing, False, Nothing)

        End Try

    End Sub
#End Region

#End Region

#Region "Eventos"

#Region "PreviewKeydown"

    Private Sub Tela_A_Fazer_Relatorio_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' Keys start out handled. Unused keys, and P without Ctrl, are released so they keep their
        ' normal behavior.
        e.Handled = True

        ' The bitwise And tests only the Control bit, so Ctrl+Shift+P also counts.
        Dim ctrl_pressionada As Boolean = ((System.Windows.Input.Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control)

        Select Case e.Key

            Case Key.P

                If ctrl_pressionada
                    ' A disabled print button blocks the shortcut as well.
                    If Me.btnImprimir.IsEnabled Then
                        btnImprimir_Click()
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

#Region "Constructor"

    Private Sub Tela_A_Fazer_Relatorio_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' Loaded can fire again when the screen is re-added to the visual tree. This Static flag
        ' keeps the first date picker from taking focus more than once.
        Static _focusSet As Boolean = False

        If _focusSet Then Return

        _focusSet = True

        Me.Dtp_Entre.Focus()

    End Sub

#End Region

    Private Sub Botoes_Controle_Tela_PreviewMouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles Botoes_Controle_Tela.PreviewMouseDoubleClick

        ' Swallows double-clicks on the control buttons so they go no further.
        e.Handled = True

    End Sub

#Region "DatePicker"

    Private Sub Dtp_E_Data_Selecionada_Changed(sender As Object, e As RoutedEventArgs) Handles Dtp_E.Data_Selecionada_Changed

        ' Choosing a date in Dtp_E clears Dtp_Entre's error and warning, but only when an error
        ' message is present.
        If Not String.IsNullOrEmpty(Dtp_Entre.Mensagem_Erro) Then

            Dtp_Entre.Mensagem_Erro = ""
            Dtp_Entre.Mensagem_Atencao = ""

        End If

    End Sub

#End Region

#End Region

End Class
