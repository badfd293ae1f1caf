' Runs the print action of this screen. Under a circular wait screen, _Controlador runs one of two
' searches chosen by the report type, the print is logged, and the report opens. Five message
' types share Pesquisar_Mensagem, while Historico uses Pesquisar_Historico, and each case writes
' its own log screen value. A blank or incorrect date reported by that work is shown on the
' matching date of _UC_Rel_Mensagens, which is focused as the wait screen hides. Any other
' exception ends in a message box.
Imports System.Windows
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Funcoes

''' <summary>
''' Lógica interna para Tela_Rel_Mensagens.xaml
''' </summary>
Partial Public Class Tela_Rel_Mensagens
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

    Private Async Sub _Imprimir_Click_000(sender As Object, e As RoutedEventArgs) Handles btnImprimir.Click
        Dim _Tela_Espera As New Espera_Circular
        Dim _Ctrl_Focado As Windows.UIElement = Nothing
        Dim _Tab_Index As Windows.Controls.UserControl = Nothing

        Await Modulo_Animacoes.Exibir_TelaAsync(_Tela_Espera, Tela_Raiz, Tela_Em_Si)

        Try
            Select Case _Controlador.Tipo_Relatorio
                ' Geral, Pessoal, Filtro_Duplicidade and the two visualized and not-visualized
                ' personal types all share this search and log under
                ' Tela_Relatorio_Mensagens_Duplicidade.
                Case S9_Ambiente.Enumerador.Relatorios.Tipo_Relatorios_Mensagem.Geral, S9_Ambiente.Enumerador.Relatorios.Tipo_Relatorios_Mensagem.Pessoal, S9_Ambiente.Enumerador.Relatorios.Tipo_Relatorios_Mensagem.Filtro_Duplicidade, S9_Ambiente.Enumerador.Relatorios.Tipo_Relatorios_Mensagem.Pessoal_Ja_Visualizada, S9_Ambiente.Enumerador.Relatorios.Tipo_Relatorios_Mensagem.Pessoal_Nao_Visualizada
                    Await _Controlador.Pesquisar_Mensagem
                    Dim _Log As String = "Imprimiu relatório - " & _Controlador.Tipo_Relatorio
                    S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.Relatorios, S9_Classe_Dados.Util.Log.Enum.Telas.Tela_Relatorio_Mensagens_Duplicidade, S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Imprimir, _Log)

                ' Historico has its own search and log screen. A type in neither case opens the
                ' report without a search.
                Case S9_Ambiente.Enumerador.Relatorios.Tipo_Relatorios_Mensagem.Historico
                    Await _Controlador.Pesquisar_Historico
                    Dim _Log As String = "Imprimiu relatório - " & _Controlador.Tipo_Relatorio
                    S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.Relatorios, S9_Classe_Dados.Util.Log.Enum.Telas.Tela_Relatorio_Historico, S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Imprimir, _Log)
            End Select
            ' Stored before Abrir_Relatorios, so it is set while the report opens.
            S9_Classes.Relatorio.Retorno_Foco = btnImprimir

            _Controlador.Abrir_Relatorios()
            Await Modulo_Animacoes.Ocultar_TelaAsync(_Tela_Espera)
        Catch ex As Campo_Obrigatorio_Branco
            With ex
                ' Only the two date names are mapped; any other name shows no message and leaves
                ' _Ctrl_Focado as Nothing.
                Select Case ex.Nome_Campo
                    Case "Data Inicial"
                        _UC_Rel_Mensagens.Dt_Inicial.Mensagem_Erro = ex.Message
                        _Ctrl_Focado = _UC_Rel_Mensagens.Dt_Inicial
                        _Tab_Index = _UC_Rel_Mensagens
                    Case "Data Final"
                        _UC_Rel_Mensagens.Dt_Final.Mensagem_Erro = ex.Message
                        _Ctrl_Focado = _UC_Rel_Mensagens.Dt_Final
                        _Tab_Index = _UC_Rel_Mensagens
                End Select
            End With
            Modulo_Animacoes.Ocultar_Tela(_Tela_Espera, Foco:=_Ctrl_Focado)
        Catch ex As Campo_Incorreto
            With ex
                Select Case ex.Nome_Campo
                    Case "Data Final"
                        _Ctrl_Focado = _UC_Rel_Mensagens.Dt_Final
                        _UC_Rel_Mensagens.Dt_Final.Mensagem_Erro = ex.Message
                End Select
            End With
            Modulo_Animacoes.Ocultar_Tela(_Tela_Espera, Foco:=_Ctrl_Focado)
        Catch ex As Exception
            ' Catch clauses are tested in order, so this general one stays after the validation
            ' types. It hides the wait screen with no focus target and shows the message.
            Modulo_Animacoes.Ocultar_Tela(_Tela_Espera)
            MessageBox.Show(ex.Message)
        End Try
    End Sub
End Class
