' Runs the print action of this screen. A circular wait screen covers the window while
' _Controlador runs the search for the selected report type, logs the print and opens the report.
' Validation exceptions from that work put their message on the matching date field of
' _UC_Rel_A_Fazer, and that field is focused as the wait screen hides. Any other exception hides
' the wait screen and shows its message in a message box.
Imports System.Windows
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Funcoes

''' <summary>
''' Lógica interna para Tela_Relatorio_A_Fazer.xaml
''' </summary>
Partial Public Class Tela_Rel_A_Fazer
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

    Private Async Sub _Imprimir_Click_000(sender As Object, e As RoutedEventArgs)
        Dim _Tela_Espera As New Espera_Circular
        Dim _Ctrl_Focado As Windows.UIElement = Nothing
        Dim _Tab_Index As Windows.Controls.UserControl = Nothing

        Await Modulo_Animacoes.Exibir_TelaAsync(_Tela_Espera, Tela_Raiz, Tela_Em_Si)

        Try
            ' Only the Geral type runs a search and writes a log entry; any other value skips
            ' straight to opening the report.
            Select Case _Controlador.Tipo_Relatorio
                Case S9_Ambiente.Enumerador.Relatorios.Tipo_Relatorios_A_Fazer.Geral
                    Await _Controlador.Pesquisar_A_Fazer_Geral
                    Dim _Log As String = "Imprimiu relatório - " & _Controlador.Tipo_Relatorio
                    S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.Relatorios, S9_Classe_Dados.Util.Log.Enum.Telas.Tela_Relatorio_A_Fazer_Geral, S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Imprimir, _Log)
            End Select
            ' Recorded before Abrir_Relatorios is called, so it is already in place while the
            ' report opens.
            S9_Classes.Relatorio.Retorno_Foco = btnImprimir

            _Controlador.Abrir_Relatorios()
            Await Modulo_Animacoes.Ocultar_TelaAsync(_Tela_Espera)
        Catch ex As Campo_Obrigatorio_Branco
            With ex
                ' A Nome_Campo other than the two dates sets no message and leaves the focus
                ' target as Nothing.
                Select Case ex.Nome_Campo
                    Case "Data Inicial"
                        _UC_Rel_A_Fazer.Dt_Inicial.Mensagem_Erro = ex.Message
                        _Ctrl_Focado = _UC_Rel_A_Fazer.Dt_Inicial
                        _Tab_Index = _UC_Rel_A_Fazer
                    Case "Data Final"
                        _UC_Rel_A_Fazer.Dt_Final.Mensagem_Erro = ex.Message
                        _Ctrl_Focado = _UC_Rel_A_Fazer.Dt_Final
                        _Tab_Index = _UC_Rel_A_Fazer
                End Select
            End With
            Modulo_Animacoes.Ocultar_Tela(_Tela_Espera, Foco:=_Ctrl_Focado)
        Catch ex As Campo_Incorreto
            With ex
                Select Case ex.Nome_Campo
                    Case "Data Final"
                        _Ctrl_Focado = _UC_Rel_A_Fazer.Dt_Final
                        _UC_Rel_A_Fazer.Dt_Final.Mensagem_Erro = ex.Message
                End Select
            End With
            Modulo_Animacoes.Ocultar_Tela(_Tela_Espera, Foco:=_Ctrl_Focado)
        Catch ex As Exception
            Modulo_Animacoes.Ocultar_Tela(_Tela_Espera)
            MessageBox.Show(ex.Message)
        End Try
    End Sub
End Class
