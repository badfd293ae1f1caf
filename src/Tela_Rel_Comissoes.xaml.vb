' A WPF screen for requesting the commission report. The print button or Ctrl+P shows a circular
' wait overlay and asks the controller to search commissions. Validation exceptions from that
' search are shown as error messages on the date or branch fields of the embedded general user
' control. The controller's Pesquisa_Concluida event then either shows the search error or opens
' the reports through Imprimir. The overlay created when printing is kept in _Espera_Circular so
' the completion handler and Imprimir can hide it later.
Imports S9_Classe_Dados.Util.Log
Imports S9_Classe_Dados.Util.Log.[Enum]
Imports S9_Classes
Imports System.Windows.Input
Imports JaltaRio_Classe_Dados
Imports JaltaRioControls
Imports S9_Funcoes
Imports System.Windows
Imports System.Windows.Media.Animation
Imports System.Windows.Controls
Imports S9_Classe_Dados.Util.Auxiliares
Imports S9_Classe_Dados

Public Class CommissionReportScreen

#Region "Controlador"
    ''' <summary>
    ''' WithEvents lets _Controlador_Pesquisa_Concluida handle this controller's event. The field is
    ''' filled lazily by the property below.
    ''' </summary>
    Dim WithEvents _Controlador As Classe_Comissoes_Simples_Movimento_Relatorio
    Public ReadOnly Property Controlador As Classe_Comissoes_Simples_Movimento_Relatorio
        Get
            ' The first access, in the constructor's DataContext assignment, creates the single
            ' instance that bindings and every handler here share.
            If _Controlador Is Nothing Then _Controlador = New Classe_Comissoes_Simples_Movimento_Relatorio
            Return _Controlador
        End Get
    End Property
#End Region

#Region " Construtores "
    Dim Tela_Espera As New Espera_Circular
    ''' <summary>
    ''' Replaced on each print and read later by the completion handler and Imprimir, so those paths
    ''' hide the overlay that the latest print showed.
    ''' </summary>
    Dim _Espera_Circular As Espera_Circular
    Dim _UC_Rel_Comissoes_Geral As UC_Rel_Comissoes_Geral

    Public Sub New()

        ' Inicialização
        InitializeComponent()
        Me.DataContext = Controlador

        '' ' Inicializações controladas aqui 

        ''User Controls
        _UC_Rel_Comissoes_Geral = Me.Slider_Menu.Retorna_UserControl(Of UC_Rel_Comissoes_Geral)()

    End Sub
#End Region

#Region " Eventos "
    Private Sub Tela_Rel_Comissoes_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' The bitwise And isolates the Control flag, so Ctrl+P also fires when another modifier
        ' such as Shift is held.
        Dim Ctrl As Boolean = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control

        Select Case e.Key
            Case Key.P
                If Ctrl Then
                    ' Checking IsEnabled stops the shortcut from printing while the button is
                    ' disabled.
                    If btnImprimir.IsEnabled Then
                        btnImprimir_Click()
                    End If
                Else
                    e.Handled = False
                End If
            Case Key.Escape
                ' Escape closes the screen through the control buttons and marks the key as
                ' handled.
                Me.Botoes_Controle_Tela.Fechar()
                e.Handled = True
        End Select

    End Sub

    Private Sub Tela_Rel_Comissoes_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' A Static local survives between calls, so controller initialization and the focus move
        ' run only on the first Loaded event.
        Static _isInitialized As Boolean = False
        If _isInitialized = False Then
            _isInitialized = True
            Controlador.Inicializacao()
            Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
        End If

    End Sub

    Private Sub btnImprimir_Click() Handles btnImprimir.Click

        ' The overlay is shown over Tela_Em_Si before searching. Every exit path below hides it,
        ' either directly or in a dialog callback.
        _Espera_Circular = New Espera_Circular()
        Exibir_Tela(_Espera_Circular, Me.Tela_Raiz, Me.Tela_Em_Si)

        ' Captured before the Try so the dialog callbacks can reselect the general control and the
        ' offending field.
        Dim UC_CampoErro As UserControl = _UC_Rel_Comissoes_Geral
        Dim CampoErro As Object = Nothing

        Try

            ' The overlay is not hidden on this path. The report opens from the Pesquisa_Concluida
            ' handler once the controller raises it.
            Me.Controlador.Pesquisar_Comissoes()
            '
            Dim Log_Mensagem As String = "Imprimiu relatório"
            '
            S9_Classe_Dados.Util.Log.Log.Escrever(Modulo.RELATORIOS, Telas.RELATORIO_COMISSOES, Acao_INTERMEDIARIO.IMPRIMIR, Log_Mensagem)

        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco

            ' Only "Data Inicial" and "Data Final" are mapped to fields. For any other name,
            ' CampoErro stays Nothing, but the dialog is still shown.
            Select Case ex.Nome_Campo
                Case "Data Inicial"
                    _UC_Rel_Comissoes_Geral.Dtp_Inicio.Mensagem_Erro = ex.Message
                    CampoErro = _UC_Rel_Comissoes_Geral.Dtp_Inicio

                Case "Data Final"
                    _UC_Rel_Comissoes_Geral.Dtp_Fim.Mensagem_Erro = ex.Message
                    CampoErro = _UC_Rel_Comissoes_Geral.Dtp_Fim

            End Select
            ' Hiding the overlay and reselecting the field run in the completion callback, after
            ' the user dismisses the message.
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, OnComplet_Opc:=Sub()
                                                                                      Ocultar_Tela(_Espera_Circular)
                                                                                      Slider_Menu.Seleciona_UserControl(UC_CampoErro, CampoErro)
                                                                                  End Sub)

        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Incorreto

            ' "Filial Acesso" is the only name that flags Text_Filial.
            Select Case ex.Nome_Campo
                Case "Filial Acesso"
                    CampoErro = _UC_Rel_Comissoes_Geral.Text_Filial
                    _UC_Rel_Comissoes_Geral.Text_Filial.Mensagem_Erro = ex.Message
            End Select
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, OnComplet_Opc:=Sub()
                                                                                      Ocultar_Tela(_Espera_Circular)
                                                                                      Slider_Menu.Seleciona_UserControl(UC_CampoErro, CampoErro)
                                                                                  End Sub)

        Catch ex As Exception
            ' For other errors, the overlay is hidden after the dialog and no field is selected.
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, OnComplet_Opc:=Sub() Ocultar_Tela(_Espera_Circular, OnComplete:=Nothing))
        End Try

        Exit Sub

    End Sub

    Private Sub _Controlador_Pesquisa_Concluida(sender As Object, e As Pesquisa_ConcluidaEventArgs) Handles _Controlador.Pesquisa_Concluida
        e.Handled = True

        ' A search failure reported through the event is shown in a dialog. Focus then moves on,
        ' and nothing is printed.
        If e.Exception IsNot Nothing Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", e.Exception.Message, OnComplet_Opc:=Sub()
                                                                                                  Ocultar_Tela(_Espera_Circular)
                                                                                                  Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
                                                                                              End Sub)
        Else
            Imprimir()
        End If

    End Sub

    ''' <summary>
    ''' This Async Sub is fire-and-forget. Task.Run only queues the work back to the UI dispatcher
    ''' with BeginInvoke, so Abrir_Relatorios and the overlay hiding run on the UI thread.
    ''' </summary>
    Private Async Sub Imprimir()

        Dim UC_CampoErro As UserControl = Nothing
        Dim CampoErro As Object = Nothing

        Try
            Await Task.Run(Sub()
                               Application.Current.Dispatcher.BeginInvoke(New UiCallback(Sub()
                                                                                             Try
                                                                                                 ' Relatorio.Retorno_Foco is set to the print button
                                                                                                 ' before the reports are opened.
                                                                                                 Relatorio.Retorno_Foco = Me.btnImprimir
                                                                                                 Me.Controlador.Abrir_Relatorios()

                                                                                                 ' The null check covers the case where Imprimir runs
                                                                                                 ' before any print has created an overlay.
                                                                                                 If _Espera_Circular IsNot Nothing Then Ocultar_Tela(_Espera_Circular)
                                                                                             Catch ex As Exception
                                                                                                 Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, OnComplet_Opc:=Sub() Ocultar_Tela(_Espera_Circular))
                                                                                             End Try
                                                                                         End Sub))
                           End Sub)

        Catch ex As Exception
            ' The outer Catch only sees failures from scheduling the work. Errors inside the
            ' dispatched callback are handled by the inner Try.
            Ocultar_Tela(_Espera_Circular)
            Slider_Menu.Seleciona_UserControl(UC_CampoErro, CampoErro)

        End Try

    End Sub
#End Region


End Class
