' Runs the print action of this screen with no branch on the report type. Under a circular wait
' screen, _Controlador searches the logs, the print itself is logged, and the report opens. Blank
' dates, and the many fields that Campo_Corporate can name, are mapped by Nome_Campo to controls
' of _UC_Logs, which get the message and focus as the wait screen hides. There is no catch for
' Campo_Incorreto, so such an exception reaches the general catch and a message box.
Imports System.Data.Linq
Imports System.Windows
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Funcoes

''' <summary>
''' Lógica interna para Tela_Rel_Logs.xaml
''' </summary>
Partial Public Class Tela_Rel_Logs
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

    Private Async Sub _Imprimir_Click_000(sender As Object, e As RoutedEventArgs) Handles btnImprimir.Click
        Dim _Tela_Espera As New Espera_Circular
        Dim _Ctrl_Focado As Windows.UIElement = Nothing
        Dim _Tab_Index As Windows.Controls.UserControl = Nothing

        Await Modulo_Animacoes.Exibir_TelaAsync(_Tela_Espera, Tela_Raiz, Tela_Em_Si)

        Try
            Await _Controlador.Pesquisar_Logs()

            Dim _Log As String = "Imprimiu relatório - " & _Controlador.Tipo_Relatorio
            ' The entry is written under Tela_Relatorio_Exclusoes_Cliente after the search returns
            ' and before the report opens.
            S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.Relatorios, S9_Classe_Dados.Util.Log.Enum.Telas.Tela_Relatorio_Exclusoes_Cliente, S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Imprimir, _Log)
            ' Set before Abrir_Relatorios, so it is already recorded while the report opens.
            S9_Classes.Relatorio.Retorno_Foco = btnImprimir
            _Controlador.Abrir_Relatorios()
            Await Modulo_Animacoes.Ocultar_TelaAsync(_Tela_Espera)
        Catch ex As Campo_Obrigatorio_Branco
            With ex
                ' Uses the With block's implicit target, so .Nome_Campo is the same as
                ' ex.Nome_Campo.
                Select Case .Nome_Campo
                    Case "Data Inicial"
                        _UC_Logs.Dt_Ini.Mensagem_Erro = ex.Message
                        _Ctrl_Focado = _UC_Logs.Dt_Ini
                        _Tab_Index = _UC_Logs
                    Case "Data Final"
                        _UC_Logs.Dt_Fim.Mensagem_Erro = ex.Message
                        _Ctrl_Focado = _UC_Logs.Dt_Fim
                        _Tab_Index = _UC_Logs
                End Select
            End With
            Modulo_Animacoes.Ocultar_Tela(_Tela_Espera, Foco:=_Ctrl_Focado)
        Catch ex As Campo_Corporate
            ' Campo_Corporate can name Tipo, Data, Módulo, Telas, Campo, Antes or Depois. Only the
            ' matching control gets the message and focus, and none of these cases sets
            ' _Tab_Index.
            With ex
                Select Case ex.Nome_Campo
                    Case "Tipo"
                        _UC_Logs.cboTipo.Mensagem_Erro = ex.Message
                        _Ctrl_Focado = _UC_Logs.cboTipo
                    Case "Data"
                        _UC_Logs.Cbo_Filtro_Data.Mensagem_Erro = ex.Message
                        _Ctrl_Focado = _UC_Logs.Cbo_Filtro_Data
                    Case "Módulo"
                        _UC_Logs.cboModulo.Mensagem_Erro = ex.Message
                        _Ctrl_Focado = _UC_Logs.cboModulo
                    Case "Telas"
                        _UC_Logs.cboTela.Mensagem_Erro = ex.Message
                        _Ctrl_Focado = _UC_Logs.cboTela
                    Case "Campo"
                        _UC_Logs.cboCampo.Mensagem_Erro = ex.Message
                        _Ctrl_Focado = _UC_Logs.cboCampo
                    Case "Antes"
                        _UC_Logs.txtAntes.Mensagem_Erro = ex.Message
                        _Ctrl_Focado = _UC_Logs.txtAntes
                    Case "Depois"
                        _UC_Logs.txtDepois.Mensagem_Erro = ex.Message
                        _Ctrl_Focado = _UC_Logs.txtDepois

                End Select
            End With
            ' An unmatched name leaves _Ctrl_Focado as Nothing here.
            Modulo_Animacoes.Ocultar_Tela(_Tela_Espera, Foco:=_Ctrl_Focado)
        Catch ex As Exception
            ' Any other failure hides the wait screen and shows its message to the user.
            Modulo_Animacoes.Ocultar_Tela(_Tela_Espera)
            MessageBox.Show(ex.Message)
        End Try
    End Sub
End Class
