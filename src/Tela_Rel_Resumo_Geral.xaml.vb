' A screen for a general summary report, with a Classe_Resumo_Geral_Relatorio controller as its
' data context. The print button or Ctrl+P first has the controller validate the filled fields. If
' that passes, the screen shows a circular wait overlay and has the controller open the report. A
' missing required field puts the error on the matching date or cost-table control, and the dialog
' points to that control.
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Controls.Primitives
Imports S9_Classes
Imports System.Windows.Media.Animation
Imports S9_Funcoes.Animacoes
Imports S9_Funcoes
Imports S9_Excecao

Partial Public Class Tela_Rel_Resumo_Geral
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

    Public WithEvents Controlador As Classe_Resumo_Geral_Relatorio = New Classe_Resumo_Geral_Relatorio

    Public Sub New()
        InitializeComponent()
        DataContext = Controlador
    End Sub

    Private Sub btnImprimir_Click() Handles btnImprimir.Click
        ' This stays btnImprimir when the field name matches none of the cases below.
        Dim sender As Object = btnImprimir
        ' Clears the earlier error marks so that only this validation's errors are shown.
        Limpa_Mensagens_Erro(Me)
        Try
            Controlador.Valida_Preenchimento()
            Abrir_Relatorio()
        Catch ex As Excecoes.Validacao.Campo_Obrigatorio_Branco
            Select Case ex.Nome_Campo
                Case "Data Inicial"
                    sender = Dtp_Inicial
                Case "Data Final"
                    sender = Dtp_Final
                Case "Tabela de Custo"
                    sender = Tabela_Custo
            End Select
            sender.Mensagem_Erro = ex.Message
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, , , , , , , sender)
        Catch ex As Exception
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, , , , , , , btnImprimir)
        End Try
    End Sub

    Public Sub Abrir_Relatorio()

        Dim espera As New Espera_Circular

        Exibir_Tela(espera, Tela_Raiz, Tela_Em_Si, False, 300, 0, True,
                    Async Sub()
                        ' DeferOpenReport runs on a pool thread and only posts OpenReportDeferred
                        ' back to the UI dispatcher. This queues the report opening behind the
                        ' overlay instead of running it inline.
                        Await Task.Run(AddressOf DeferOpenReport)
                    End Sub, Nothing, True, Nothing)

    End Sub

    Private Sub DeferOpenReport()
        Dispatcher.BeginInvoke(New UiCallback(AddressOf OpenReportDeferred))
    End Sub

    Private Sub OpenReportDeferred()
        ' Focus returns to the print button when the report closes.
        Relatorio.Retorno_Foco = btnImprimir
        Controlador.Abrir_Relatorio()
    End Sub

    Private Sub Tela_Rel_Resumo_Geral_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' Only Ctrl+P and Escape keep the key handled. Every other key goes back to False so it
        ' reaches other handlers.
        e.Handled = True
        Dim ctrl As Boolean = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control

        Select Case e.Key
            Case Key.P
                If ctrl Then
                    If btnImprimir.IsEnabled Then
                        btnImprimir_Click()
                    End If
                Else
                    e.Handled = False
                End If
            Case Key.Escape
                Botoes_Controle_Tela.Fechar()
            Case Else
                e.Handled = False
        End Select

    End Sub

    Dim _isLoaded As Boolean

    Private Sub Tela_Rel_Resumo_Geral_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' Loaded can fire more than once, so the first-focus move to Text_Filial happens only the
        ' first time.
        If _isLoaded Then
            Exit Sub
        End If
        _isLoaded = True

        Text_Filial.Focus()
    End Sub

    Private Sub Dtp_Final_Data_Selecionada_Changed(sender As Object, e As RoutedEventArgs) Handles Dtp_Final.Data_Selecionada_Changed

        ' Choosing a final date clears the initial date's error and attention messages.
        If (Not String.IsNullOrEmpty(Dtp_Inicial.Mensagem_Erro)) Then

            Dtp_Inicial.Mensagem_Erro = ""
            Dtp_Inicial.Mensagem_Atencao = ""
        End If

    End Sub

End Class
