' Runs the print action of this screen with no branch on the report type. Under a circular wait
' screen, _Controlador always searches the card payment check, the print is logged, and the report
' opens. A blank date or an incorrect final date from that work is shown on the matching control
' of _UC_Conf_Pgto_Cartao and focused as the wait screen hides. Any other exception hides the wait
' screen and shows its message.
Imports System.Windows
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Funcoes

''' <summary>
''' Lógica interna para Tela_Rel_Conferencia_Cartoes_Caixa.xaml
''' </summary>
Partial Public Class Tela_Rel_Conferencia_Cartoes_Caixa
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

    Private Async Sub _Imprimir_Click_000(sender As Object, e As RoutedEventArgs) Handles btnImprimir.Click
        Dim _Tela_Espera As New Espera_Circular
        Dim _Ctrl_Focado As Windows.UIElement = Nothing
        Dim _Tab_Index As Windows.Controls.UserControl = Nothing

        Await Modulo_Animacoes.Exibir_TelaAsync(_Tela_Espera, Tela_Raiz, Tela_Em_Si)

        Try
            ' The log entry is written only after the search returns, so a search that throws
            ' leaves no print log.
            Await _Controlador.Pesquisar_Conf_Pgto_Cartao()
            Dim _Log As String = "Imprimiu relatório - " & _Controlador.Tipo_Relatorio
            S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.Relatorios, S9_Classe_Dados.Util.Log.Enum.Telas.Tela_Relatorio_Conferencia_Pagamentos_Cartao, S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Imprimir, _Log)

            ' Set before Abrir_Relatorios, so it is already recorded while the report opens.
            S9_Classes.Relatorio.Retorno_Foco = btnImprimir
            _Controlador.Abrir_Relatorios()
            Await Modulo_Animacoes.Ocultar_TelaAsync(_Tela_Espera)
        Catch ex As Campo_Obrigatorio_Branco
            With ex
                Select Case ex.Nome_Campo
                    Case "Data Inicial"
                        _UC_Conf_Pgto_Cartao.Data_De.Mensagem_Erro = ex.Message
                        ' The date filter combo is marked along with the date, while focus goes to
                        ' the date.
                        _UC_Conf_Pgto_Cartao.Cbo_Filtro_Data.Mensagem_Erro = ex.Message
                        _Ctrl_Focado = _UC_Conf_Pgto_Cartao.Data_De
                        _Tab_Index = _UC_Conf_Pgto_Cartao
                    Case "Data Final"
                        _UC_Conf_Pgto_Cartao.Data_Ate.Mensagem_Erro = ex.Message
                        _UC_Conf_Pgto_Cartao.Cbo_Filtro_Data.Mensagem_Erro = ex.Message
                        _Ctrl_Focado = _UC_Conf_Pgto_Cartao.Data_Ate
                        _Tab_Index = _UC_Conf_Pgto_Cartao
                End Select
            End With
            ' An unmapped Nome_Campo leaves _Ctrl_Focado as Nothing here.
            Modulo_Animacoes.Ocultar_Tela(_Tela_Espera, Foco:=_Ctrl_Focado)

        Catch ex As Campo_Incorreto
            With ex
                Select Case ex.Nome_Campo
                    Case "Data Final"
                        _Ctrl_Focado = _UC_Conf_Pgto_Cartao.Data_Ate
                        _UC_Conf_Pgto_Cartao.Data_Ate.Mensagem_Erro = ex.Message
                End Select
            End With
            Modulo_Animacoes.Ocultar_Tela(_Tela_Espera, Foco:=_Ctrl_Focado)
        Catch ex As Exception
            ' Any other failure hides the wait screen and shows the error message.
            Modulo_Animacoes.Ocultar_Tela(_Tela_Espera)
            MessageBox.Show(ex.Message)
        End Try
    End Sub
End Class
