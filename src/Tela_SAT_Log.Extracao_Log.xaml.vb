' Extracts the SAT log through the controller while a circular wait overlay is shown, writing a
' log entry before and after the extraction. On failure it logs the exception message under an
' intermediate action level and shows it in a dialog. The Finally hides the overlay and returns
' focus to B_Consulta whether or not extraction succeeded.
Imports System.Windows
Imports S9_Funcoes
Imports S9_Classe_Dados
Imports S9_Classe_Dados.Util.Log
Imports JaltaRioControls

Partial Public Class Tela_SAT_Log
    Inherits JaltaRioTela_Acoplavel

    Private Async Sub B_Extrair_Log_Click(sender As Object, e As RoutedEventArgs)

        Dim Espera As New Espera_Circular

        Modulo_Animacoes.Exibir_Tela(Espera, _Tela_Raiz, _Tela_Em_Si)

        Try

            Dim Texto_Log As String = ""

            Texto_Log = "Extraindo Log do SAT"
            ' Written before the extraction, so a failed attempt still leaves its start recorded
            ' next to the error entry.
            Await Log.EscreverAsync(S9_Classe_Dados.Util.Log.Enum.Modulo.Ambiente,
                                    S9_Classe_Dados.Util.Log.Enum.Telas.Tela_SAT_Log,
                                    S9_Classe_Dados.Util.Log.Enum.Acao_BASICO.Outros,
                                    Texto_Log)

            Await Controlador.Extrair_Log()

            Texto_Log = "Extração de Log Concluída"
            Await Log.EscreverAsync(S9_Classe_Dados.Util.Log.Enum.Modulo.Ambiente,
                                    S9_Classe_Dados.Util.Log.Enum.Telas.Tela_SAT_Log,
                                    S9_Classe_Dados.Util.Log.Enum.Acao_BASICO.Outros,
                                    Texto_Log)

        Catch ex As Exception

            ' Await is not allowed in a Catch block in VB, so the synchronous Log.Escrever and
            ' Exibir_Dialogo are used here.
            Dim Texto_Log As String = "Erro ao extrair Log " & ex.Message
            Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.Ambiente,
                        S9_Classe_Dados.Util.Log.Enum.Telas.Tela_SAT_Log,
                        S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Outros,
                        Texto_Log)
            Exibir_Dialogo("Atenção", ex.Message, , False)    'IMPRIMIR ERRO EM DIALOGO

        Finally

            Modulo_Animacoes.Ocultar_Tela(Espera, 300, 0, True, Nothing, False, B_Consulta)

        End Try

    End Sub

End Class
