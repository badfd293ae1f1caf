' Runs the print action of this screen. Under a circular wait screen, _Controlador searches
' consumption costs when the report type is Consumo, the print is logged against
' Tela_Relatorio_Custos_Consumo, and the report opens. A blank date or an incorrect final date
' from that work is shown on the matching control of _UC_Rel_Consumo, which gets focus as the wait
' screen hides. Any other exception hides the wait screen and shows its message.
Imports System.Windows
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Funcoes

''' <summary>
''' Lógica interna para Tela_Rel_Centro_De_Custo.xaml
''' </summary>
Partial Public Class Tela_Rel_Centro_De_Custo
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

    Private Async Sub _Imprimir_Click_000(sender As Object, e As RoutedEventArgs) Handles btnImprimir.Click
        Dim _Tela_Espera As New Espera_Circular
        Dim _Ctrl_Focado As Windows.UIElement = Nothing
        Dim _Tab_Index As Windows.Controls.UserControl = Nothing

        ' Shown and awaited before the Try, so the wait screen is up for the whole search and
        ' report opening.
        Await Modulo_Animacoes.Exibir_TelaAsync(_Tela_Espera, Tela_Raiz, Tela_Em_Si)

        Try
            Select Case _Controlador.Tipo_Relatorio
                ' Consumo is the only handled type; other values open the report without a search
                ' or log entry.
                Case S9_Ambiente.Enumerador.Relatorios.Tipo_Relatorios_Centro_De_Custo.Consumo
                    Await _Controlador.Pesquisar_Custos_Consumo()
                    Dim _Log As String = "Imprimiu relatório - " & _Controlador.Tipo_Relatorio
                    S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.Relatorios, S9_Classe_Dados.Util.Log.Enum.Telas.Tela_Relatorio_Custos_Consumo, S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Imprimir, _Log)

            End Select
            S9_Classes.Relatorio.Retorno_Foco = btnImprimir
            _Controlador.Abrir_Relatorios()
            Await Modulo_Animacoes.Ocultar_TelaAsync(_Tela_Espera)
        Catch ex As Campo_Obrigatorio_Branco
            With ex
                Select Case ex.Nome_Campo
                    Case "Data Inicial"
                        _UC_Rel_Consumo.Data_De.Mensagem_Erro = ex.Message
                        ' Both the date and the date filter combo receive the message; focus goes
                        ' to the date.
                        _UC_Rel_Consumo.Cbo_Filtro_Data.Mensagem_Erro = ex.Message
                        _Ctrl_Focado = _UC_Rel_Consumo.Data_De
                        _Tab_Index = _UC_Rel_Consumo
                    Case "Data Final"
                        _UC_Rel_Consumo.Data_Ate.Mensagem_Erro = ex.Message
                        _UC_Rel_Consumo.Cbo_Filtro_Data.Mensagem_Erro = ex.Message
                        _Ctrl_Focado = _UC_Rel_Consumo.Data_Ate
                        _Tab_Index = _UC_Rel_Consumo
                End Select
            End With
            ' With an unmapped Nome_Campo, _Ctrl_Focado is still Nothing when it is passed as
            ' Foco.
            Modulo_Animacoes.Ocultar_Tela(_Tela_Espera, Foco:=_Ctrl_Focado)
        Catch ex As Campo_Incorreto
            With ex
                Select Case ex.Nome_Campo
                    Case "Data Final"
                        _Ctrl_Focado = _UC_Rel_Consumo.Data_Ate
                        _UC_Rel_Consumo.Data_Ate.Mensagem_Erro = ex.Message
                End Select
            End With
            Modulo_Animacoes.Ocultar_Tela(_Tela_Espera, Foco:=_Ctrl_Focado)
        Catch ex As Exception
            ' This is the last handler; it hides the wait screen and shows the error.
            Modulo_Animacoes.Ocultar_Tela(_Tela_Espera)
            MessageBox.Show(ex.Message)
        End Try
    End Sub
End Class
