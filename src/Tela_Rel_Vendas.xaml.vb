' A docked sales-report screen whose controller, built for the report type passed to the
' constructor, is bound as the DataContext. The filter user control is taken from the slider menu.
' Printing shows a circular wait overlay, asks the controller to search and logs the action. Each
' typed validation exception names a field, which is mapped to a filter control that gets the
' error text; after the overlay hides, a dialog shows the message and reselects that control when
' closed. The controller's Pesquisa_Concluida event either reports the failure or shows the
' overlay again with ShowResultsAsync as its callback. Escape closes the screen.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Ambiente.Enumerador.Relatorios
Imports JaltaRioControls
Imports JaltaRio_Funcoes.Ex_Enumeradores
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Excecao.Excecoes
Imports S9_Classe_Dados.Util.Log

Partial Public Class Tela_Rel_Vendas

    Inherits JaltaRioTela_Acoplavel

#Region "Construtor"

    ''' <summary>
    ''' Holds the filters, runs the search and raises Pesquisa_Concluida; WithEvents lets the
    ''' handler below attach through Handles.
    ''' </summary>
    Public WithEvents Controlador As Classe_Vendas_Relatorio

    ''' <summary>
    ''' Filter user control hosted in the slider menu; its fields receive the validation messages
    ''' and the focus.
    ''' </summary>
    Private _UC_Vendas_Rel As UC_Rel_Vendas_Geral

    ''' <summary>
    ''' A single overlay instance is shown and hidden by both the print handler and the
    ''' search-completion handler.
    ''' </summary>
    Private Tela_Espera As New Espera_Circular

    Public Sub New(Tipo_Relatorio As Tipo_Relatorio_Venda_Compra)

        InitializeComponent()

        ' Created before the DataContext assignment so the bindings resolve against the controller
        ' for this report type.
        Controlador = New Classe_Vendas_Relatorio(Tipo_Relatorio)

        DataContext = Controlador

        ' Looked up after InitializeComponent, because Slider_Menu is created by the markup.
        _UC_Vendas_Rel = Slider_Menu.Retorna_UserControl(Of UC_Rel_Vendas_Geral)()

        ' Only the Series type changes the title and shows the icon; other types keep the markup
        ' defaults.
        If Tipo_Relatorio = Tipo_Relatorio_Venda_Compra.Series Then

            Titulo_Rel.Text = "Relatório de Vendas de Séries"

            Icone_Corporate_Series.Visibility = Visibility.Visible

        End If

    End Sub

#End Region

#Region "Não Editáveis"

    Private Sub btnImprimir_Click(sender As Object, e As RoutedEventArgs) Handles btnImprimir.Click

        ' Stays Nothing unless a validation catch maps the field to a control, so the general
        ' Exception catch always passes Nothing.
        Dim FocusTarget As Object = Nothing

        ' Local copy captured by the dialog callbacks to reselect this control in the slider menu.
        Dim UC_Atual As UserControl = _UC_Vendas_Rel

        Try

            Exibir_Tela(Tela_Espera, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

            ' Validation failures surface here as typed exceptions caught below; the log line runs
            ' only when this call returns without throwing.
            Controlador.Pesquisar_Vendas()

            Dim Log_Movimento As String = "Imprimiu relatório - " & Ler_Nome(Controlador.Tipo_Relatorio)

            Log.Escrever([Enum].Modulo.Relatorio_Movimento, [Enum].Telas.Tela_Relatorio_Movimento_Vendas, [Enum].Acao_INTERMEDIARIO.Imprimir, Log_Movimento)

        Catch [Error] As Validacao.Campo_Obrigatorio_Branco

            ' Maps the blank field name to its control; an unmatched name leaves FocusTarget as
            ' Nothing, but the dialog is still shown.
            Select Case [Error].Nome_Campo


                Case "Data Inicial"

                    _UC_Vendas_Rel.Dtp_Inicial.Mensagem_Erro = [Error].Message

                    FocusTarget = _UC_Vendas_Rel.Dtp_Inicial

                Case "Data Final"

                    _UC_Vendas_Rel.Dtp_Final.Mensagem_Erro = [Error].Message

                    FocusTarget = _UC_Vendas_Rel.Dtp_Final

                ' A blank "Coluna" is also reported on the branch text field.
                Case "Coluna"

                    _UC_Vendas_Rel.Text_Filial.Mensagem_Erro = [Error].Message

                    FocusTarget = _UC_Vendas_Rel.Text_Filial

            End Select

            ' The dialog is opened from the overlay's hide callback, so it appears only once the
            ' wait screen is gone; closing it reselects UC_Atual and focuses FocusTarget.
            Ocultar_Tela(Tela_Espera, 300, 0, True, Sub()

                                                        Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", [Error].Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media, Nothing, Nothing,
                                                                       Sub() Slider_Menu.Seleciona_UserControl(Of UserControl)(UC_Atual, FocusTarget),
                                                                       "", TextAlignment.Center, False, True, False)

                                                        ' Enabled inside the same callback, so another print
                                                        ' can start only after the overlay has been hidden.
                                                        btnImprimir.IsEnabled = True

                                                    End Sub, False, Nothing)

        Catch ex_Incorr As Validacao.Campo_Incorreto

            ' Incorrect values: "Filial" and "Filial Acesso" both mark the branch field, and this
            ' dialog uses left-aligned text.
            Select Case ex_Incorr.Nome_Campo


                Case "Tipo"

                    _UC_Vendas_Rel.Cbo_Tipo.Mensagem_Erro = ex_Incorr.Message

                    FocusTarget = _UC_Vendas_Rel.Cbo_Tipo

                Case "Filial"

                    _UC_Vendas_Rel.Text_Filial.Mensagem_Erro = ex_Incorr.Message

                    FocusTarget = _UC_Vendas_Rel.Text_Filial

                Case "Filial Acesso"

                    FocusTarget = _UC_Vendas_Rel.Text_Filial

                    _UC_Vendas_Rel.Text_Filial.Mensagem_Erro = ex_Incorr.Message

            End Select

            Ocultar_Tela(Tela_Espera, 300, 0, True, Sub()

                                                        Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex_Incorr.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media, Nothing, Nothing,
                                                                       Sub() Slider_Menu.Seleciona_UserControl(Of UserControl)(UC_Atual, FocusTarget),
                                                                       "", TextAlignment.Left, False, True, False)

                                                        btnImprimir.IsEnabled = True

                                                    End Sub, False, Nothing)

        Catch [Error] As Validacao.Campo_Corporate

            ' Only "Novo Código" has a target, the swap combo; any other name shows the dialog
            ' with no field marked.
            Select Case [Error].Nome_Campo

                Case "Novo Código"

                    _UC_Vendas_Rel.cbo_Trocar.Mensagem_Erro = [Error].Message

                    FocusTarget = _UC_Vendas_Rel.cbo_Trocar

            End Select

            Ocultar_Tela(Tela_Espera, 300, 0, True, Sub()

                                                        Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", [Error].Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media, Nothing, Nothing,
                                                                       Sub() Slider_Menu.Seleciona_UserControl(Of UserControl)(UC_Atual, FocusTarget),
                                                                       "", TextAlignment.Left, False, True, False)

                                                        btnImprimir.IsEnabled = True

                                                    End Sub, False, Nothing)

        Catch ex As Exception

            ' Fallback for any other exception: the message is shown with no field marked and no
            ' reselect callback.
            Ocultar_Tela(Tela_Espera, 300, 0, True, Sub()

                                                        Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media, Nothing, FocusTarget,
                                                                       Nothing,
                                                                       "", TextAlignment.Center, False, True, False)

                                                        btnImprimir.IsEnabled = True

                                                    End Sub, False, Nothing)

        End Try

    End Sub

    Private Sub Tela_Rel_Vendas_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' A Static local keeps its value between Loaded events, so the branch field gets focus
        ' only on the first load, even if the screen is loaded again.
        Static _focusApplied As Boolean = False

        If _focusApplied Then Return

        _focusApplied = True

        _UC_Vendas_Rel.Text_Filial.Focus()

    End Sub

    Private Sub Botoes_Controle_Tela_PreviewMouseDoubleClick(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Botoes_Controle_Tela.PreviewMouseDoubleClick

        ' Swallows double-clicks on the window-control buttons so they go no further.
        e.Handled = True

    End Sub

    Private Sub Tela_Rel_Vendas_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown

        ' Assumed handled, then undone for every key except Escape, so only Escape is consumed and
        ' other keys keep routing.
        e.Handled = True

        Select Case e.Key

            Case Input.Key.Escape

                Botoes_Controle_Tela.Fechar()

            Case Else

                e.Handled = False

        End Select

    End Sub

    Private Sub Controlador_Pesquisa_Concluida(sender As Object, e As JaltaRio_Classe_Dados.Pesquisa_ConcluidaEventArgs) Handles Controlador.Pesquisa_Concluida

        ' Marked handled before either branch runs.
        e.Handled = True

        ' On a search failure, hide the overlay and show the exception message, then return before
        ' the results step.
        If e.Exception IsNot Nothing Then

            Ocultar_Tela(Tela_Espera, 300, 0, True, Sub() _
                                              Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", e.Exception.Message, Tipo:=S9_Funcoes.Tamanhos_Dialogo_Modal.Media), False, Nothing)

            Return

        End If

        ' On success, the overlay is shown again with ShowResultsAsync passed as its callback.
        Exibir_Tela(Tela_Espera, Tela_Raiz, Tela_Em_Si, False, 300, 0, True, AddressOf ShowResultsAsync, Nothing, True, Nothing)

    End Sub

#End Region

#Region "Editáveis"

    Private Sub FocusNextControl()

        MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))

    End Sub

    ''' <summary>
    ''' Queued on the dispatcher instead of run at once, so it executes after the dispatcher's
    ''' current work.
    ''' </summary>
    Private Sub ScheduleOpenReports()

        Dispatcher.BeginInvoke(Sub() OpenReportsOnDispatch())

    End Sub

    Private Sub OpenReportsOnDispatch()

        ' Assigned before Abrir_Relatorios runs, so it is already set when the reports open.
        Relatorio.Retorno_Foco = btnImprimir

        Controlador.Abrir_Relatorios()

    End Sub

#End Region

End Class
