' Runs the print action of this screen. Under a circular wait screen, _Controlador searches the
' client account when the report type is Conta_Cliente, the print is logged, and the report opens.
' A blank date or an incorrect final date from that work is shown on the matching control of
' _UC_Rel_Conta_Cliente, which takes focus as the wait screen hides. Any other exception ends in a
' message box.
Imports System.Windows
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Funcoes

''' <summary>
''' Lógica interna para Tela_Rel_Conta_Cliente.xaml
''' </summary>
Partial Public Class Tela_Rel_Conta_Cliente
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

    Private Async Sub _Imprimir_Click_000(sender As Object, e As RoutedEventArgs) Handles btnImprimir.Click
        Dim _Tela_Espera As New Espera_Circular
        Dim _Ctrl_Focado As Windows.UIElement = Nothing
        Dim _Tab_Index As Windows.Controls.UserControl = Nothing

        ' Awaited before the Try, so the wait screen covers the window for the whole search and
        ' report opening.
        Await Modulo_Animacoes.Exibir_TelaAsync(_Tela_Espera, Tela_Raiz, Tela_Em_Si)

        Try
            Select Case _Controlador.Tipo_Relatorio
                ' Conta_Cliente is the only handled type; other values open the report without a
                ' search or log entry.
                Case S9_Ambiente.Enumerador.Relatorios.Tipo_Relatorios_Documentos.Conta_Cliente
                    Await _Controlador.Pesquisar_Conta_Cliente()
                    Dim _Log As String = "Imprimiu relatório - " & _Controlador.Tipo_Relatorio
                    S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.Relatorios, S9_Classe_Dados.Util.Log.Enum.Telas.Tela_Relatorio_Conta_Cliente, S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Imprimir, _Log)
            End Select
            ' Set before Abrir_Relatorios, so it is already recorded while the report opens.
            S9_Classes.Relatorio.Retorno_Foco = btnImprimir
            _Controlador.Abrir_Relatorios()
            Await Modulo_Animacoes.Ocultar_TelaAsync(_Tela_Espera)
        Catch ex As Campo_Obrigatorio_Branco
            With ex
                Select Case ex.Nome_Campo
                    Case "Data Inicial"
                        _UC_Rel_Conta_Cliente.Data_De.Mensagem_Erro = ex.Message
                        ' The date filter combo is marked along with the date, while focus goes to
                        ' the date.
                        _UC_Rel_Conta_Cliente.Cbo_Filtro_Data.Mensagem_Erro = ex.Message
                        _Ctrl_Focado = _UC_Rel_Conta_Cliente.Data_De
                        _Tab_Index = _UC_Rel_Conta_Cliente
                    Case "Data Final"
                        _UC_Rel_Conta_Cliente.Data_Ate.Mensagem_Erro = ex.Message
                        _UC_Rel_Conta_Cliente.Cbo_Filtro_Data.Mensagem_Erro = ex.Message
                        _Ctrl_Focado = _UC_Rel_Conta_Cliente.Data_Ate
                        _Tab_Index = _UC_Rel_Conta_Cliente
                End Select
            End With
            Modulo_Animacoes.Ocultar_Tela(_Tela_Espera, Foco:=_Ctrl_Focado)
        Catch ex As Campo_Incorreto
            ' Only an incorrect Data Final is mapped; it marks Data_Ate alone, not the filter
            ' combo.
            With ex
                Select Case ex.Nome_Campo
                    Case "Data Final"
                        _Ctrl_Focado = _UC_Rel_Conta_Cliente.Data_Ate
                        _UC_Rel_Conta_Cliente.Data_Ate.Mensagem_Erro = ex.Message
                End Select
            End With
            Modulo_Animacoes.Ocultar_Tela(_Tela_Espera, Foco:=_Ctrl_Focado)
        Catch ex As Exception
            ' Any other failure hides the wait screen and shows the error to the user.
            Modulo_Animacoes.Ocultar_Tela(_Tela_Espera)
            MessageBox.Show(ex.Message)
        End Try
    End Sub
End Class
