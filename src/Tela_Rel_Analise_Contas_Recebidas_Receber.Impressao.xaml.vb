' Runs the print action of this screen. Under a circular wait screen, _Controlador searches the
' general accounts for the Geral report type, the print is logged, and the report opens.
' Validation exceptions are routed by type and Nome_Campo to controls of _UC_Rel_Analise_Contas,
' which get the message and take focus when the wait screen hides. Missing dates, a rejected
' Filial and an incorrect final date each have their own catch. Everything else ends in a message
' box.
Imports System.Windows
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Funcoes

''' <summary>
''' Lógica interna para Tela_Rel_Analise_Contas_Recebidas_Receber.xaml
''' </summary>
Partial Public Class Tela_Rel_Analise_Contas_Recebidas_Receber
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

    Private Async Sub _Imprimir_Click_000(sender As Object, e As RoutedEventArgs) Handles btnImprimir.Click
        Dim _Tela_Espera As New Espera_Circular
        Dim _Ctrl_Focado As Windows.UIElement = Nothing
        Dim _Tab_Index As Windows.Controls.UserControl = Nothing

        Await Modulo_Animacoes.Exibir_TelaAsync(_Tela_Espera, Tela_Raiz, Tela_Em_Si)

        Try
            Select Case _Controlador.Tipo_Relatorio
                ' Only Geral runs the search and writes a log entry; any other type goes straight
                ' to opening the report.
                Case S9_Ambiente.Enumerador.Relatorios.Tipo_Relatorios_Contas.Geral
                    Await _Controlador.Pesquisar_Contas_Gerais()
                    Dim _Log As String = "Imprimiu relatório - " & _Controlador.Tipo_Relatorio
                    S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.Relatorios, S9_Classe_Dados.Util.Log.Enum.Telas.Tela_Relatorio_Receber_Analise_Geral, S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Imprimir, _Log)
            End Select
            ' Set before Abrir_Relatorios, so the print button is recorded by the time the report
            ' opens.
            S9_Classes.Relatorio.Retorno_Foco = btnImprimir
            _Controlador.Abrir_Relatorios()
            Await Modulo_Animacoes.Ocultar_TelaAsync(_Tela_Espera)
        Catch ex As Campo_Obrigatorio_Branco
            With ex
                Select Case ex.Nome_Campo
                    Case "Data Inicial"
                        _UC_Rel_Analise_Contas.Data_De.Mensagem_Erro = ex.Message
                        ' The date filter combo is marked too, so the message shows on the date
                        ' and on the combo that chose the period. Focus still goes to the date
                        ' itself.
                        _UC_Rel_Analise_Contas.Cbo_Filtro_Data.Mensagem_Erro = ex.Message
                        _Ctrl_Focado = _UC_Rel_Analise_Contas.Data_De
                        _Tab_Index = _UC_Rel_Analise_Contas
                    Case "Data Final"
                        _UC_Rel_Analise_Contas.Data_Ate.Mensagem_Erro = ex.Message
                        _UC_Rel_Analise_Contas.Cbo_Filtro_Data.Mensagem_Erro = ex.Message
                        _Ctrl_Focado = _UC_Rel_Analise_Contas.Data_Ate
                        _Tab_Index = _UC_Rel_Analise_Contas

                End Select
            End With
            Modulo_Animacoes.Ocultar_Tela(_Tela_Espera, Foco:=_Ctrl_Focado)
        Catch ex As Campo_Corporate
            With ex
                Select Case ex.Nome_Campo
                    Case "Filial"
                        _UC_Rel_Analise_Contas.Filial.Mensagem_Erro = ex.Message
                        _Ctrl_Focado = _UC_Rel_Analise_Contas.Filial
                        _Tab_Index = _UC_Rel_Analise_Contas
                End Select
            End With
            Modulo_Animacoes.Ocultar_Tela(_Tela_Espera, Foco:=_Ctrl_Focado)
        Catch ex As Campo_Incorreto
            ' An incorrect final date marks only Data_Ate, not the filter combo.
            With ex
                Select Case ex.Nome_Campo
                    Case "Data Final"
                        _Ctrl_Focado = _UC_Rel_Analise_Contas.Data_Ate
                        _UC_Rel_Analise_Contas.Data_Ate.Mensagem_Erro = ex.Message
                End Select
            End With
            Modulo_Animacoes.Ocultar_Tela(_Tela_Espera, Foco:=_Ctrl_Focado)
        Catch ex As Exception
            ' Kept last so it cannot capture the validation types; it hides the wait screen and shows the error.
            Modulo_Animacoes.Ocultar_Tela(_Tela_Espera)
            MessageBox.Show(ex.Message)
        End Try
    End Sub
End Class
