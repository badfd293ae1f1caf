' Runs the print action of this screen. A circular wait screen covers the window while
' _Controlador searches the agenda for the selected report type and opens the report; no log entry
' is written here. A blank or incorrect date reported by that work marks the date on
' _UC_Rel_Agenda and focuses it as the wait screen hides. Other exceptions show their message in a
' message box.
Imports System.Windows
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Funcoes

''' <summary>
''' Lógica interna para Tela_Rel_Agenda.xaml
''' </summary>
Partial Public Class Tela_Rel_Agenda
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

    Private Async Sub _Imprimir_Click_000(sender As Object, e As RoutedEventArgs)
        Dim _Tela_Espera As New Espera_Circular
        Dim _Ctrl_Focado As Windows.UIElement = Nothing
        Dim _Tab_Index As Windows.Controls.UserControl = Nothing


        Await Modulo_Animacoes.Exibir_TelaAsync(_Tela_Espera, Tela_Raiz, Tela_Em_Si)

        Try
            Select Case _Controlador.Tipo_Relatorio
                ' Geral, Pessoal and Filtro_Geral all share one search; any other type opens the
                ' report without searching first.
                Case S9_Ambiente.Enumerador.Relatorios.Tipo_Relatorios_Agenda.Geral, S9_Ambiente.Enumerador.Relatorios.Tipo_Relatorios_Agenda.Pessoal, S9_Ambiente.Enumerador.Relatorios.Tipo_Relatorios_Agenda.Filtro_Geral
                    Await _Controlador.Pesquisar_Agenda

            End Select
            S9_Classes.Relatorio.Retorno_Foco = btnImprimir

            _Controlador.Abrir_Relatorios()
            Await Modulo_Animacoes.Ocultar_TelaAsync(_Tela_Espera)
        Catch ex As Campo_Obrigatorio_Branco
            With ex
                Select Case ex.Nome_Campo
                    Case "Data Inicial"
                        _UC_Rel_Agenda.Dt_Inicial.Mensagem_Erro = ex.Message
                        _Ctrl_Focado = _UC_Rel_Agenda.Dt_Inicial
                        _Tab_Index = _UC_Rel_Agenda
                    Case "Data Final"
                        _UC_Rel_Agenda.Dt_Final.Mensagem_Erro = ex.Message
                        _Ctrl_Focado = _UC_Rel_Agenda.Dt_Final
                        _Tab_Index = _UC_Rel_Agenda
                End Select
            End With
            ' When Nome_Campo names neither date, _Ctrl_Focado is still Nothing here.
            Modulo_Animacoes.Ocultar_Tela(_Tela_Espera, Foco:=_Ctrl_Focado)
        Catch ex As Campo_Incorreto
            With ex
                Select Case ex.Nome_Campo
                    Case "Data Final"
                        _Ctrl_Focado = _UC_Rel_Agenda.Dt_Final
                        _UC_Rel_Agenda.Dt_Final.Mensagem_Erro = ex.Message
                End Select
            End With
            Modulo_Animacoes.Ocultar_Tela(_Tela_Espera, Foco:=_Ctrl_Focado)
        Catch ex As Exception
            ' Catch clauses are tested in order, so this general one stays after the validation
            ' types it would otherwise take.
            Modulo_Animacoes.Ocultar_Tela(_Tela_Espera)
            MessageBox.Show(ex.Message)
        End Try
    End Sub
End Class
