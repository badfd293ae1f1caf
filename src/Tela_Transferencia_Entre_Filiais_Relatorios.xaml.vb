' WPF code-behind for the report panel of the transfer-between-branches screen. Print or F2 asks
' Controlador_Relatorio to search using the parent screen's Controlador. Its Pesquisa_Concluida
' event then decides what happens next: on success the panel is shown and the reports are opened,
' and on failure a dialog shows the error. Cancel or Escape hides the panel and returns focus to
' the parent's print button. Tela_Pai must be set before either button is used.
Imports System.Windows
Imports System.Windows.Input
Imports S9_Classes.S9_Componentes
Imports JaltaRio_Classe_Dados
Imports S9_Funcoes.Modulo_Animacoes
Imports S9_Funcoes

Public Class Tela_Transferencia_Entre_Filiais_Relatorios
    Private _Tela_Espera As New Espera_Circular

    Public Property Tela_Pai As Tela_Transferencia_Entre_Filiais
    ''' <summary>
    ''' Classe específica
    ''' </summary>
    Public WithEvents Controlador_Relatorio As New S9_Classes.Classe_Transferencia_Relatorio

    Private Sub Tela_Transferencia_Entre_Filiais_Relatorios_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Handled is set to true first, and only the Case Else branch resets it, so F2 and Escape
        ' stop here while other keys keep routing.
        e.Handled = True

        Select Case e.Key
            Case Key.F2 'Abrir pesquisa
                ' The IsEnabled check makes the shortcut follow the same availability as the
                ' button itself.
                If Me.B_Imprimir_Relatorio.IsEnabled = True Then Me.B_Imprimir_Relatorio_Click()
            Case Key.Escape 'Cancelar
                If Me.B_Cancelar_Relatorio.IsEnabled = True Then Me.B_Cancelar_Relatorio_Click()
            Case Else
                e.Handled = False
        End Select
    End Sub

    Private Sub Controlador_Relatorio_Pesquisa_Concluida(sender As Object, e As Pesquisa_ConcluidaEventArgs) Handles Controlador_Relatorio.Pesquisa_Concluida
        e.Handled = True

        If e.Exception Is Nothing Then

            'Anima exibição da pesquisa
            Exibir_Tela(_Tela_Espera, Tela_Raiz_Relatorios, Tela_Em_Si_Relatorios, False, 300, 0, True,
                Async Sub()
                    ' Task.Run only queues a BeginInvoke back to the dispatcher, so
                    ' Abrir_Relatorios still runs on the UI thread, after the display call
                    ' returns.
                    Await Task.Run(Sub() Me.Dispatcher.BeginInvoke(New Action(Sub() Controlador_Relatorio.Abrir_Relatorios())))
                End Sub, Nothing, True, Nothing)


        Else

            ' When the dialog closes, focus moves to the next element in this panel.
            Dialogo.Exibir(Tela_Raiz_Relatorios, Tela_Em_Si_Relatorios, 'Tela Pai
                "Atenção", e.Exception.Message, Nothing, Nothing, 'Titulo, mensagem, lista botoes e lista ações
                False, "", 'Se possui chavezinha
                Tamanhos_Dialogo_Modal.Medio, Nothing, Nothing, 'Tamanho do dialogo, tela vinculada
                Sub() Me.MoveFocus(New System.Windows.Input.TraversalRequest(System.Windows.Input.FocusNavigationDirection.Next)),
                "", TextAlignment.Center, False, True, False
            )

        End If

    End Sub

    Private Sub B_Imprimir_Relatorio_Click() Handles B_Imprimir_Relatorio.Click
        Try
            ' Any exception thrown synchronously here is caught and dropped, so the user only sees
            ' errors delivered through Pesquisa_Concluida.
            Controlador_Relatorio.Pesquisar_Transferencia(Tela_Pai.Controlador)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub B_Cancelar_Relatorio_Click() Handles B_Cancelar_Relatorio.Click

        Ocultar_Tela(Me, 300, 0, True, Sub() Tela_Pai.B_Imprimir.Focus(), False, Nothing)
    End Sub

    Private Sub Tela_Transferencia_Entre_Filiais_Relatorios_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' A Static local keeps its value across Loaded events, so the initial focus move happens
        ' once even if the panel is loaded again.
        Static jah_carregado As Boolean = False

        If jah_carregado Then Exit Sub
        jah_carregado = True

        Me.MoveFocus(New System.Windows.Input.TraversalRequest(System.Windows.Input.FocusNavigationDirection.Next))
    End Sub

End Class
