Imports System.Data.Entity

Imports System.Windows
Imports System.Windows.Input

Imports S9_Classes
Imports S9_Classes.Escritorio_Servico
Imports S9_Email
Imports S9_Sync_Classes.Classes_Sync
Imports S9_Utilitarios_Dados

Imports JaltaRio_Boletos
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports JaltaRioControls

Imports S9_Classe_Dados
Imports S9_Excecao
Imports S9_Excecao.Excecoes
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Funcoes
Imports S9_Funcoes.Dialogo

Public Class Tela_Rel_A_Fazer
    Inherits JaltaRioTela_Acoplavel

    ''' <summary>
    ''' WithEvents is required for the Handles clause on Pesquisa_Concluida.
    ''' </summary>
    Public WithEvents Controlador As New Classe_A_Fazer_Relatorio()
    Dim Tela_Espera As New Espera_Circular

    Public Sub New()

        'Inicializa os componentes, principalmente a tela (UI)
        Call Me.InitializeComponent()

        'Liga a tela com o conteudo (Classe_Acesso_Sistema)
        Me.DataContext = Me.Controlador

        'Adiciona as areas ao comboBox
        Call Controlador.Adiciona_Area()
    End Sub

#Region "Controle"


    ''' <summary>
    ''' Search failures are shown here. On success, the flow continues in
    ''' Controlador_Pesquisa_Concluida.
    ''' </summary>
    Private Sub btnImprimir_Click() Handles btnImprimir.Click

        'Faz a pesquisa
        Dim Ctl_Retorno As Object = Nothing
        Dim Mens As String = ""
        Try
            Controlador.Pesquisa_A_Fazer(0L, True)


        Catch ex As Campo_Obrigatorio_Branco
            ' Only the two date fields are mapped. Any other field name leaves Ctl_Retorno as
            ' Nothing, so the dialog has no control to return focus to.
            Select Case ex.Nome_Campo
                Case "Data Inicial"
                    Ctl_Retorno = Dtp_Entre
                    Dtp_Entre.Mensagem_Erro = ex.Message
                Case "Data Final"
                    Ctl_Retorno = Dtp_E
                    Dtp_E.Mensagem_Erro = ex.Message
            End Select

            Mens = ex.Message
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si,
                           "Atenção",
                           Mens,
                           Nothing, Nothing, False, "", _
                           Tamanhos_Dialogo_Modal.Media, Nothing, Ctl_Retorno, Nothing, "", _
                           TextAlignment.Center, False, True, False)
        Catch ex As Exception
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si,
                                                      "Erro",
                                                      ex.Message, _
                                Nothing, Nothing, False, "",
                                Tamanhos_Dialogo_Modal.Media, Nothing, Ctl_Retorno, Nothing, "", _
                                TextAlignment.Center, False, True, False)

            Call Ocultar_Tela(Tela_Espera, 300, 0, True, Nothing, False, Nothing)

        End Try
    End Sub

#Region "Eventos do Classe_A_Fazer_RelatorioClasse"

    Private Sub Controlador_Pesquisa_Concluida(sender As Object, e As JaltaRio_Classe_Dados.Pesquisa_ConcluidaEventArgs) Handles Controlador.Pesquisa_Concluida
        'Atualiza a tela
        e.Handled = True

        'Se ocorreu algum erro
        If (e.Exception IsNot Nothing) Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si,
                 "Atenção",
                 e.Exception.Message, _
                 Nothing, Nothing, False, "",
                 Tamanhos_Dialogo_Modal.Media, Nothing, Nothing, AddressOf FocusNextControl, "", _
                 TextAlignment.Center, False, True, _
                 False)
            Return
        End If

        'Exibe a tela de espera e depois abre o relatório
        Call Exibir_Tela(Tela_Espera, Me.Tela_Raiz, Me.Tela_Em_Si, False, 300, 0, True, AddressOf AnimateScreenAsync, Nothing, True, Nothing)

    End Sub

#End Region

#Region "Eventos do UserControl"

    Private Sub Tela_A_Fazer_Relatorio_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        'Manipula os atalhos do telado
        e.Handled = True

        'Verifica se uma tecla foi pressionada juntamente com a ctrl 
        Dim Ctrl As Boolean = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control

        Select Case e.Key
            Case Key.P
                If Ctrl Then
                    ' Ctrl+P respects the button's enabled state, so the shortcut cannot print
                    ' when the button itself could not.
                    If Me.btnImprimir.IsEnabled Then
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

    Private Sub Tela_A_Fazer_Relatorio_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        'Define o foco default do sistema
        Static _focusSet As Boolean = False

        If _focusSet Then Return
        _focusSet = True

        'Foco no campo adicinal
        Me.cboArea.Focus()
    End Sub

#End Region

#Region "Controles"

    Private Sub Botoes_Controle_Tela_Antes_Acoplar(sender As Object, e As ControleTelaEventArgs) Handles Botoes_Controle_Tela.Antes_Acoplar
        'Permite apenas Resize_Mode = NoResize para evitar que buga a tela caso o
        'usuario de um Restore Down ou Maximizar na Janela_Host

        'Se for uma janela...
        If TypeOf Me.Janela_Responsavel Is JaltaRioJanela_Host Then
            'Verifica se é janela de host, neste caso só janela de Host
            'pode ter o ResizeMode mudado
            Me.Janela_Responsavel.ResizeMode = Windows.ResizeMode.NoResize
        End If
    End Sub

    ''' <summary>
    ''' Handled in the Preview phase so the double click never reaches the handler that would
    ''' resize the host window.
    ''' </summary>
    Private Sub Botoes_Controle_Tela_PreviewMouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles Botoes_Controle_Tela.PreviewMouseDoubleClick
        'Impede que rode o DoubleClick e de um ResizeMode na Janela_Host

        e.Handled = True
    End Sub

    Private Sub Dtp_E_Data_Selecionada_Changed(sender As Object, e As RoutedEventArgs) Handles Dtp_E.Data_Selecionada_Changed
        'Quando o segundo datePicker muda o valor boga informações
        'de erro caso tenha aparecido devido à segunda data estar
        'menor que a primeira, neste caso, não exibe mais aviso
        'de erro

        If String.IsNullOrEmpty(Dtp_Entre.Mensagem_Erro) = False Then
            Dtp_Entre.Mensagem_Erro = ""
            Dtp_Entre.Mensagem_Atencao = ""
        End If
    End Sub

#End Region

#End Region

    Private Sub FocusNextControl()
        Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
    End Sub

    Private Async Sub AnimateScreenAsync()
        ' Task.Run moves off the UI thread, and QueueOpenReports then queues the opening back
        ' onto the Dispatcher, so the report opens after the wait screen has had its turn to
        ' show.
        Await Task.Run(AddressOf QueueOpenReports)
    End Sub

    Private Sub QueueOpenReports()
        ' OpenReportsAndFocus sets a control reference and opens the report, so it must run on
        ' the UI thread, never on the pool thread.
        Me.Dispatcher.BeginInvoke(New UiCallback(AddressOf OpenReportsAndFocus))
    End Sub

    Private Sub OpenReportsAndFocus()
        ' Assigned before Abrir_Relatorios, since that call is what opens the report.
        Relatorio.Retorno_Foco = btnImprimir
        'Aciona o relatório.
        Controlador.Abrir_Relatorios()
    End Sub

End Class
