' Provides a dockable screen that searches an agenda and opens its report. The constructor binds
' the screen to a Classe_Agenda_Relatorio controller. Printing, by button or Ctrl+P, calls
' Pesquisar_Agenda, and a required-field failure for either date is sent back to that date picker.
' The result then arrives through the controller's Pesquisa_Concluida event: an exception is shown
' in a dialog, and otherwise the report opens behind a circular wait screen.
Imports System.Windows
Imports System.Windows.Input
Imports JaltaRioControls
Imports S9_Classes
Imports JaltaRio_Classe_Dados
Imports S9_Excecao
Imports S9_Classe_Dados
Imports S9_Funcoes

Public Class Tela_Rel_Agenda : Inherits JaltaRioTela_Acoplavel

    ''' <summary>
    ''' The search result does not come back from Pesquisar_Agenda. It comes through the
    ''' Pesquisa_Concluida handler below.
    ''' </summary>
    Public WithEvents Controlador As New Classe_Agenda_Relatorio
    Private Tela_Espera As New Espera_Circular
#Region "Métodos da Tela"
    Sub New()

        InitializeComponent()
        ' The DataContext is set before Adiciona_Area, so bindings are already attached when the
        ' controller changes its data.
        Me.DataContext = Controlador
        Controlador.Adiciona_Area()
    End Sub

#End Region

#Region "Eventos de Tela"
    Private Sub Tela_Rel_Agenda_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        ' Every key is marked handled at first. Only keys the screen acts on stay handled, and all
        ' others keep routing.
        e.Handled = True
        ' The Ctrl state is read from the keyboard device, because KeyEventArgs carries no
        ' modifier flags of its own.
        Dim ctrl_press As Boolean = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control
        Select Case e.Key
            Case Key.Escape
                Botoes_Controle_Tela.Fechar()
            Case Key.P
                If ctrl_press Then
                    ' The IsEnabled check keeps the shortcut from printing while the button itself
                    ' is disabled.
                    If btnImprimir.IsEnabled Then btnImprimir_Click()
                Else
                    e.Handled = False
                End If
            Case Else
                e.Handled = False
        End Select

    End Sub
    Private Sub Tela_Rel_Agenda_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Me.Loaded
        ' Loaded can fire again when the screen is re-hosted. This Static flag, kept per instance,
        ' limits the initial focus to the first time.
        Static _focusApplied As Boolean = False
        If _focusApplied Then Exit Sub
        _focusApplied = True
        cboArea.Focus()

    End Sub


#Region "Botões"
    ''' <summary>
    ''' The handler takes no parameters, so the keyboard handler can call it directly.
    ''' </summary>
    Private Sub btnImprimir_Click() Handles btnImprimir.Click
        ' The dialog's focus target defaults to the print button. It is replaced only when the
        ' failing field is one of the two dates.
        Dim controle As Object = btnImprimir
        Dim Texto_Erro As String = ""
        Try


            Controlador.Pesquisar_Agenda()

        Catch ex As Excecoes.Validacao.Campo_Obrigatorio_Branco
            ' Any other field name leaves the error on the print button and marks no picker.
            Select Case ex.Nome_Campo
                Case "Data Inicial"
                    controle = Me.Dtp_Data
                    Me.Dtp_Data.Mensagem_Erro = ex.Message
                Case "Data Final"
                    controle = Me.Dtp_Ate
                    Me.Dtp_Ate.Mensagem_Erro = ex.Message
            End Select

            Texto_Erro = ex.Message

            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", Texto_Erro, , , False, "", 1, , controle)
        Catch ex As Exception
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Erro", ex.Message, , , False, "", 1, , controle)
        End Try

    End Sub
#End Region

    Private Sub Controlador_Contatos_Pesquisa_Concluida(sender As Object, e As Pesquisa_ConcluidaEventArgs) Handles Controlador.Pesquisa_Concluida
        e.Handled = True
        Dim mensagem As String

        If e.Exception IsNot Nothing Then

            mensagem = e.Exception.Message
            ' After the dialog closes, focus moves to the next element of the screen.
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", mensagem, , , False, , 1, , , callback:=Sub()
                                                                                                                Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
                                                                                                            End Sub)
            Exit Sub
        End If

        Dim espera As New Espera_Circular()

        ' Task.Run only posts back to the Dispatcher. Abrir_Relatorio therefore runs on the UI
        ' thread, queued behind the wait screen's display.
        Modulo_Animacoes.Exibir_Tela(espera, Tela_Raiz, Tela_Em_Si, False, 300, 0, True, Async Sub()
                                                                                        Await Task.Run(Sub()
                                                                                                           Me.Dispatcher.BeginInvoke(New UiCallback(Sub()
                                                                                                                                                         ' Retorno_Foco must be set before opening, so the
                                                                                                                                                         ' report returns focus to the print button.
                                                                                                                                                         Relatorio.Retorno_Foco = btnImprimir
                                                                                                                                                         Controlador.Abrir_Relatorio()
                                                                                                                                                     End Sub))
                                                                                                       End Sub)
                                                                                    End Sub, Nothing, True)

    End Sub

    Private Sub Botoes_Controle_Tela_PreviewMouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles Botoes_Controle_Tela.PreviewMouseDoubleClick
        ' Handling the tunnelling preview event stops double-clicks from ever reaching the control
        ' buttons.
        e.Handled = True
    End Sub

    Private Sub Dtp_Ate_Data_Selecionada_Changed(sender As Object, e As RoutedEventArgs) Handles Dtp_Ate.Data_Selecionada_Changed
        ' Choosing an end date clears the start-date picker's error and warning, since a
        ' date-range error may no longer apply.
        If Not String.IsNullOrEmpty(Me.Dtp_Data.Mensagem_Erro) Then
            Me.Dtp_Data.Mensagem_Erro = ""
            Me.Dtp_Data.Mensagem_Atencao = ""
        End If
    End Sub


#End Region

End Class
