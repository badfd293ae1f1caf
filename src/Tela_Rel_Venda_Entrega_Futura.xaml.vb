' Runs the future-delivery sales report screen. The print button or Ctrl+P asks the controller to
' search. A validation exception is matched to a field of the general filter control, which gets
' the error text, and that field is focused from the dialog. When the controller raises
' Pesquisa_Concluida, a failure shows a dialog; a success shows the waiting indicator, whose
' callback goes through a worker thread and back to the dispatcher to open the reports. The print
' button is disabled on each print and re-enabled after each handled error and after the reports
' open.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Input
Imports JaltaRioControls
Imports JaltaRio_Funcoes
Imports S9_Classes
Imports S9_Excecao
Imports S9_Funcoes

Public Class Tela_Rel_Venda_Entrega_Futura
    Inherits JaltaRioTela_Acoplavel

    ''' <summary>
    ''' Waiting indicator shown only when the search finishes without an exception.
    ''' </summary>
    Private Tela_Espera As New Espera_Circular
    ''' <summary>
    ''' Shadows hides the base member of the same name; WithEvents is what lets
    ''' Controlador_Pesquisa_Concluida bind through Handles.
    ''' </summary>
    Public Shadows WithEvents Controlador As Classe_Vendas_Entrega_Futura_Relatorio
    Dim _UC_Rel_Venda_Entrega_Futura_Geral As UC_Rel_Venda_Entrega_Futura_Geral

    Public Sub New()

        ' Esta chamada é exigida pelo designer.
        InitializeComponent()

        Controlador = New Classe_Vendas_Entrega_Futura_Relatorio
        ' Bindings on the screen and its filter controls resolve against the controller.
        Me.DataContext = Controlador

        ' Kept so error handlers can set messages and focus on the filter fields.
        _UC_Rel_Venda_Entrega_Futura_Geral = Slider_Relatorio.Retorna_UserControl(Of UC_Rel_Venda_Entrega_Futura_Geral)

    End Sub

#Region "Métodos"

    Private Sub B_Imprimir_Click() Handles B_Imprimir.Click

        ' Disabled first so Ctrl+P cannot start a second print while one runs, since the shortcut
        ' checks IsEnabled.
        B_Imprimir.IsEnabled = False

        ' Fallback focus target when the exception names no known field.
        Dim Control_Focus As Object = B_Imprimir

        Try

            Controlador.Pesquisar_Vendas_Futuras()

            ' The log entry is written only if the search call returned without throwing.
            Dim Log_Acao = "Imprimiu relatório - " & Ex_Enumeradores.Ler_Nome(Controlador.Tipo)

            S9_Classe_Dados.Util.Log.Log.Escrever(
           S9_Classe_Dados.Util.Log.Enum.Modulo.RELATORIOS,
           S9_Classe_Dados.Util.Log.Enum.Telas.REL_VENDAS_FUTURAS,
           S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.IMPRIMIR,
           Log_Acao)


        Catch ex As Excecoes.Validacao.Campo_Obrigatorio_Branco

            ' Matched on the field name text; a name not listed leaves focus on the print button
            ' and sets no field message.
            Select Case ex.Nome_Campo

                Case "Data Inicial"
                    Control_Focus = _UC_Rel_Venda_Entrega_Futura_Geral.DatePicker_Data_Inicial
                    _UC_Rel_Venda_Entrega_Futura_Geral.DatePicker_Data_Inicial.Mensagem_Erro = ex.Message
                Case "Data Final"
                    Control_Focus = _UC_Rel_Venda_Entrega_Futura_Geral.DatePicker_Data_Final
                    _UC_Rel_Venda_Entrega_Futura_Geral.DatePicker_Data_Final.Mensagem_Erro = ex.Message
                Case "Tabela de Custo"
                    Control_Focus = _UC_Rel_Venda_Entrega_Futura_Geral.DatePicker_Data_Final
                    _UC_Rel_Venda_Entrega_Futura_Geral.DatePicker_Data_Final.Mensagem_Erro = ex.Message

            End Select

            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, CType(Control_Focus, UIElement), Nothing, "", TextAlignment.Center, False, True, False)

            B_Imprimir.IsEnabled = True

        Catch ex As Excecoes.Validacao.Campo_Incorreto

            Select Case ex.Nome_Campo

                Case "Filial Acesso"
                    Control_Focus = _UC_Rel_Venda_Entrega_Futura_Geral.Busca_Filial
                    _UC_Rel_Venda_Entrega_Futura_Geral.Busca_Filial.Mensagem_Erro = ex.Message

            End Select

            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, CType(Control_Focus, UIElement), Nothing, "", TextAlignment.Center, False, True, False)

            B_Imprimir.IsEnabled = True

        Catch ex As Exception

            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, CType(Control_Focus, UIElement), Nothing, "", TextAlignment.Center, False, True, False)

            B_Imprimir.IsEnabled = True

        End Try

    End Sub

#End Region

#Region "Atalhos"

    Private Sub Tela_Rel_Venda_Entrega_Futura_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' Claimed by default; only P without Ctrl and unlisted keys are passed back on.
        e.Handled = True

        ' Bitwise test, so Ctrl+Shift+P still counts as Ctrl+P.
        Dim Col As Boolean = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control

        Select Case e.Key

            Case Key.P

                If Col = True Then

                    ' Ignored while a print is in progress.
                    If B_Imprimir.IsEnabled = True Then
                        B_Imprimir_Click()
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

#End Region

#Region "Validação"

    Private Sub Tela_Rel_Venda_Entrega_Futura_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' Loaded can fire again when the screen re-enters the visual tree; this flag limits the
        ' initial focus to the first time.
        Static Executado As Boolean = False

        If Executado Then Exit Sub
        Executado = True

        _UC_Rel_Venda_Entrega_Futura_Geral.Busca_Filial.Focus()

    End Sub

#End Region

#Region "Repositorio"

    Private Sub Controlador_Pesquisa_Concluida(sender As Object, e As JaltaRio_Classe_Dados.Pesquisa_ConcluidaEventArgs) Handles Controlador.Pesquisa_Concluida

        e.Handled = True

        If e.Exception IsNot Nothing Then

            ' Once the dialog closes, focus moves to the next element.
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", e.Exception.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Nothing,
                           Sub() Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next)), "", TextAlignment.Center, False, True, False)

            B_Imprimir.IsEnabled = True

        Else

            ' ShowScreenAnimated is passed as the callback that opens the reports.
            Modulo_Animacoes.Exibir_Tela(Tela_Espera, Tela_Raiz, Tela_Em_Si, False, 300, 0, True, AddressOf ShowScreenAnimated, Nothing, True, Nothing)

        End If

    End Sub

    Private Async Sub ShowScreenAnimated()

        ' The worker thread only queues OpenReportsOnUi on the dispatcher, so the reports still
        ' open on the UI thread, after this callback has returned.
        Await Task.Run(AddressOf QueueOpenReports)

    End Sub

    Private Sub QueueOpenReports()

        Me.Dispatcher.BeginInvoke(New Action(AddressOf OpenReportsOnUi))

    End Sub

    Private Sub OpenReportsOnUi()

        ' Focus goes back to the print button when the report is closed.
        Relatorio.Retorno_Foco = B_Imprimir
        Controlador.Abrir_Relatorios()
        ' On success, the only place the button is re-enabled.
        B_Imprimir.IsEnabled = True

    End Sub

#End Region

End Class
