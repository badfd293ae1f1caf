' Screen that prints the issued NFCe report. The user fills Busca_Filial and the date fields,
' which bind to Controlador as DataContext, then presses the print button or Ctrl+P. The
' controller searches and raises Pesquisa_Concluida. On failure that handler shows the error. On
' success it shows a waiting overlay whose callback queues Abrir_Relatorios on the dispatcher. If
' a date field is left blank, the message is shown on that date control.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports JaltaRioControls
Imports JaltaRio_Classe_Dados
Imports S9_Classe_Dados
Imports S9_Excecao
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Funcoes
Imports S9_Classes
Imports S9_Classes.Relatorio
Imports S9_Utilitarios_Dados
Imports S9_Classe_Dados.Util.Log
Imports S9_Classe_Dados.Util.Log.[Enum]

Partial Public Class Tela_Relatorio_NFCe_Emitidas
    Inherits JaltaRioTela_Acoplavel

#Region "Propriedades"

    ''' <summary>
    ''' WithEvents lets Controlador_Pesquisa_Concluida handle this object's completion event.
    ''' </summary>
    Public WithEvents Controlador As New Classe_NFCe_Relatorio
    ''' <summary>
    ''' A single overlay instance, reused each time a search succeeds.
    ''' </summary>
    Dim Tela_Espera As New Espera_Circular()

#End Region

#Region "Construtor"

    Public Sub New()

        InitializeComponent()

        ' Set after InitializeComponent so the XAML bindings resolve against the controller.
        DataContext = Controlador

    End Sub

#End Region

#Region "Eventos da Tela"

    Private Sub Tela_Relatorio_NfCe_Emitidas_KeyDown(sender As Object, e As Input.KeyEventArgs) Handles Me.KeyDown

        ' Marked handled up front, and each branch that does not act resets it so other keys still
        ' reach the controls.
        e.Handled = True

        ' Bitmask test that is true whenever Control is among the held modifiers, even with Shift
        ' or Alt also held.
        Dim Apertou_Ctrl As Boolean = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control

        Select Case e.Key

            Case Key.P 'P - Imprimir

                If Apertou_Ctrl Then
                    ' The shortcut checks the button's enabled state, so Ctrl+P does nothing while
                    ' the button is disabled.
                    If B_Imprimir.IsEnabled Then
                        B_Imprimir_Click()
                    End If
                Else
                    e.Handled = False
                End If

            Case Key.Escape 'ESC - Fechar

                Botoes_Controle_Tela.Fechar()

            Case Else

                e.Handled = False

        End Select

    End Sub

    Private Sub Tela_Relatorio_NfCe_Emitidas_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' Static keeps its value across Loaded events, so focus goes to Busca_Filial only on the
        ' first load.
        Static _focusApplied As Boolean = False

        If _focusApplied Then Exit Sub

        _focusApplied = True

        Busca_Filial.Focus()

    End Sub

#End Region

#Region "Filial"

    Private Sub Busca_Filial_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Busca_Filial.Clicou_Lupa

        ' The lookup receives the text already typed in Busca_Filial.
        Controlador.Detalhe_Filial.Selecionar(Tela_Raiz, Tela_Em_Si, "Filiais - Busca", Data_Inicial, _
                                              Nothing, Busca_Filial.Text, Nothing, Nothing, Nothing, "", _
                                              Nothing, Nothing, New Thickness(10, 40, 10, 40), Busca_Filial, _
                                              False, False, , Nothing, 0, False, True, True, "")

    End Sub

#End Region

#Region "Relatorio"

    Private Sub B_Imprimir_Click() Handles B_Imprimir.Click

        Dim Ctrl As Object = Nothing
        Dim Msg As String = ""

        Try

            ' The log entry is written only if this call returns without throwing. The report
            ' itself opens later, through Pesquisa_Concluida.
            Controlador.Pesquisar_NFCe()

            Dim Msg_Log As String = "Imprimiu relatório"

            Log.Escrever(Modulo.Vendas, Telas.Tela_Relatorio_NFCe_Emitidas, Acao_INTERMEDIARIO.Imprimir, Msg_Log)

        Catch ex As Campo_Obrigatorio_Branco

            ' The matching date control gets the message as its error text. For any other field
            ' name, Ctrl stays Nothing and Msg stays empty.
            Select Case ex.Nome_Campo

                Case "Data Inicial" : Ctrl = Data_Inicial : Data_Inicial.Mensagem_Erro = ex.Message : Msg = ex.Message
                Case "Data Final" : Ctrl = Data_Final : Data_Final.Mensagem_Erro = ex.Message : Msg = ex.Message

            End Select

            Dim Tela_Dialogo = New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", Msg, Nothing, Nothing, False, "", , _
                                           Nothing, Ctrl, False, "", True, False)

        Catch ex As Exception

            ' Ctrl is Nothing here, because only the catch above assigns it.
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", , _
                           Nothing, Ctrl, Nothing, "", TextAlignment.Center, False, True, False)

        End Try

    End Sub

#End Region

#Region "Controlador"

    Private Sub Controlador_Pesquisa_Concluida(sender As Object, e As Pesquisa_ConcluidaEventArgs) Handles Controlador.Pesquisa_Concluida

        e.Handled = True

        If e.Exception IsNot Nothing Then

            Dim Mensagem As String = e.Exception.Message
            ' MoveFocusNext is passed as the dialog's callback, and no report is opened on this
            ' path.
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Mensagem, Nothing, Nothing, False, "", , _
                           Nothing, Nothing, AddressOf MoveFocusNext, "", TextAlignment.Center, False, True, False)

            Exit Sub

        End If

        ' Shows the waiting overlay for 300, with QueueOpenReports as its callback.
        Exibir_Tela(Tela_Espera, Tela_Raiz, Tela_Em_Si, False, 300, 0, True, AddressOf QueueOpenReports, Nothing, True, Nothing)

    End Sub

    Private Sub MoveFocusNext()

        MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))

    End Sub

#End Region

#Region "Ajuda"

    Private Sub B_Ajuda_NFCe_Relatorio_MouseUp(sender As Object, e As MouseButtonEventArgs) _
                                      Handles B_Ajuda_NFCe_Relatorio.MouseUp

        Static _helpPopup As Ajuda_Relatorio_NFCe_Emitidas

        ' The static reference keeps one popup per screen, so a new one is created only when none
        ' exists or the last one is closed.
        If _helpPopup Is Nothing OrElse _
            _helpPopup.Situacao = JaltaRioPopup_Situacao.FECHADO Then

            _helpPopup = New Ajuda_Relatorio_NFCe_Emitidas
            _helpPopup.Mostrar(Me, B_Ajuda_NFCe_Relatorio, Nothing)

        End If

    End Sub

#End Region

#Region "Execução do Relatorio"

    Private Sub QueueOpenReports()

        ' BeginInvoke defers the opening to a later dispatcher pass instead of running it inside
        ' the overlay's callback.
        Dispatcher.BeginInvoke(New UiCallback(AddressOf OpenReportsAfterFocus))

    End Sub

    Private Sub OpenReportsAfterFocus()

        ' Set before Abrir_Relatorios so focus is handed back to the print button.
        Relatorio.Retorno_Foco = B_Imprimir
        Controlador.Abrir_Relatorios()

    End Sub

#End Region

End Class

''' <summary>
''' Popup type with no members of its own, so all of its behaviour comes from JaltaRioPopup.
''' </summary>
Public Class Ajuda_Relatorio_Nfe_Emitidas
    Inherits JaltaRioPopup

End Class
