' Runs the print action of this screen. Under a circular wait screen, _Controlador runs one of two
' searches chosen by the report type, the print is logged, and the report opens. Six commitment
' types share Pesquisar_Compromisso, while Historico uses Pesquisar_Historico, and each case
' writes its own log screen value. A blank or incorrect date reported by that work is shown on the
' matching date of _UC_Rel_Compromissos, which is focused as the wait screen hides.
Imports System.Windows
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Funcoes

''' <summary>
''' Lógica interna para Tela_Rel_Compromissos.xaml
''' </summary>
Partial Public Class Tela_Rel_Compromissos
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

    Private Async Sub _Imprimir_Click_000(sender As Object, e As RoutedEventArgs)
        Dim _Tela_Espera As New Espera_Circular
        Dim _Ctrl_Focado As Windows.UIElement = Nothing
        Dim _Tab_Index As Windows.Controls.UserControl = Nothing

        ' Awaited before the Try, so the wait screen is already up when the search starts.
        Await Modulo_Animacoes.Exibir_TelaAsync(_Tela_Espera, Tela_Raiz, Tela_Em_Si)

        Try
            Select Case _Controlador.Tipo_Relatorio
                ' Geral, Pessoal, both duplicity filters, Filtro_Status_Data and
                ' Pessoal_Fechamento all share this search and log under
                ' Tela_Relatorio_Mensagens_Duplicidade.
                Case S9_Ambiente.Enumerador.Relatorios.Tipo_Relatorios_Compromissos.Geral, S9_Ambiente.Enumerador.Relatorios.Tipo_Relatorios_Compromissos.Pessoal, S9_Ambiente.Enumerador.Relatorios.Tipo_Relatorios_Compromissos.Filtro_Duplicidade, S9_Ambiente.Enumerador.Relatorios.Tipo_Relatorios_Compromissos.Filtro_Status_Data, S9_Ambiente.Enumerador.Relatorios.Tipo_Relatorios_Compromissos.Filtro_Duplicidade_2, S9_Ambiente.Enumerador.Relatorios.Tipo_Relatorios_Compromissos.Pessoal_Fechamento
                    Await _Controlador.Pesquisar_Compromisso
                    Dim _Log As String = "Imprimiu relatório - " & _Controlador.Tipo_Relatorio
                    S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.Relatorios, S9_Classe_Dados.Util.Log.Enum.Telas.Tela_Relatorio_Mensagens_Duplicidade, S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Imprimir, _Log)
                ' Historico has its own search and log screen. A type in neither case opens the
                ' report without a search.
                Case S9_Ambiente.Enumerador.Relatorios.Tipo_Relatorios_Compromissos.Historico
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
                        _UC_Rel_Compromissos.Dt_Inicial.Mensagem_Erro = ex.Message
                        _Ctrl_Focado = _UC_Rel_Compromissos.Dt_Inicial
                        _Tab_Index = _UC_Rel_Compromissos
                    Case "Data Final"
                        _UC_Rel_Compromissos.Dt_Final.Mensagem_Erro = ex.Message
                        _Ctrl_Focado = _UC_Rel_Compromissos.Dt_Final
                        _Tab_Index = _UC_Rel_Compromissos
                End Select
            End With
            Modulo_Animacoes.Ocultar_Tela(_Tela_Espera, Foco:=_Ctrl_Focado)
        Catch ex As Campo_Incorreto
            With ex
                Select Case ex.Nome_Campo
                    Case "Data Final"
                        _Ctrl_Focado = _UC_Rel_Compromissos.Dt_Final
                        _UC_Rel_Compromissos.Dt_Final.Mensagem_Erro = ex.Message
                End Select
            End With
            Modulo_Animacoes.Ocultar_Tela(_Tela_Espera, Foco:=_Ctrl_Focado)
        Catch ex As Exception
            ' This handler stays last so it cannot capture the validation types above. It hides
            ' the wait screen and shows the error message.
            Modulo_Animacoes.Ocultar_Tela(_Tela_Espera)
            MessageBox.Show(ex.Message)
        End Try
    End Sub
End Class
