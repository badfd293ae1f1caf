' Runs the print action of this screen. Under a circular wait screen, _Controlador runs a search
' chosen by the report type, the print is logged, and the report opens. The four statement types
' share Pesquisar_Extrato_Cliente and one log screen, while Recibo_Transferencia has its own
' search and log screen. A blank or incorrect date from that work is shown on the matching date of
' _UC_Rel_Documentos and focused as the wait screen hides. Other exceptions end in a message box.
Imports System.Data.Linq
Imports System.Windows
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Funcoes

''' <summary>
''' Lógica interna para Tela_Rel_Documentos.xaml
''' </summary>
Partial Public Class Tela_Rel_Documentos
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

    Private Async Sub _Imprimir_Click_000(sender As Object, e As RoutedEventArgs)
        Dim _Tela_Espera As New Espera_Circular
        Dim _Ctrl_Focado As Windows.UIElement = Nothing
        Dim _Tab_Index As Windows.Controls.UserControl = Nothing
        ' Declared once at method level because both cases of the Select assign it.
        Dim _Log As String = ""

        Await Modulo_Animacoes.Exibir_TelaAsync(_Tela_Espera, Tela_Raiz, Tela_Em_Si)

        Try

            Select Case _Controlador.Tipo_Relatorio
                ' Extrato_Fornecedor shares the client statement search and logs under
                ' Tela_Relatorio_Extrato_Cliente.
                Case S9_Ambiente.Enumerador.Relatorios.Tipo_Relatorios_Documentos.Extrato_Cliente, S9_Ambiente.Enumerador.Relatorios.Tipo_Relatorios_Documentos.Extrato_Cliente_OS, S9_Ambiente.Enumerador.Relatorios.Tipo_Relatorios_Documentos.Extrato_Cliente_OS_Filtro, S9_Ambiente.Enumerador.Relatorios.Tipo_Relatorios_Documentos.Extrato_Fornecedor

                    Await _Controlador.Pesquisar_Extrato_Cliente()
                    _Log = "Imprimiu relatório - " & _Controlador.Tipo_Relatorio
                    S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.Relatorios, S9_Classe_Dados.Util.Log.Enum.Telas.Tela_Relatorio_Extrato_Cliente, S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Imprimir, _Log)

                ' A type in neither case opens the report without a search or log entry.
                Case S9_Ambiente.Enumerador.Relatorios.Tipo_Relatorios_Documentos.Recibo_Transferencia
                    Await _Controlador.Pesquisar_Recibo_Transferencia()

                    _Log = "Imprimiu relatório - " & _Controlador.Tipo_Relatorio
                    S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.Relatorios, S9_Classe_Dados.Util.Log.Enum.Telas.Tela_Relatorio_Documento_Recibo_Transferencia, S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Imprimir, _Log)

            End Select

            ' Set before Abrir_Relatorios, so it is already recorded while the report opens.
            S9_Classes.Relatorio.Retorno_Foco = btnImprimir

            _Controlador.Abrir_Relatorios()
            Await Modulo_Animacoes.Ocultar_TelaAsync(_Tela_Espera)
        Catch ex As Campo_Obrigatorio_Branco
            With ex
                ' Only the two date names are mapped; any other name shows no message and leaves
                ' _Ctrl_Focado as Nothing.
                Select Case ex.Nome_Campo
                    Case "Data Inicial"
                        _UC_Rel_Documentos.Dt_Inicial.Mensagem_Erro = ex.Message
                        _Ctrl_Focado = _UC_Rel_Documentos.Dt_Inicial
                        _Tab_Index = _UC_Rel_Documentos
                    Case "Data Final"
                        _UC_Rel_Documentos.Dt_Final.Mensagem_Erro = ex.Message
                        _Ctrl_Focado = _UC_Rel_Documentos.Dt_Final
                        _Tab_Index = _UC_Rel_Documentos
                End Select
            End With
            Modulo_Animacoes.Ocultar_Tela(_Tela_Espera, Foco:=_Ctrl_Focado)
        Catch ex As Campo_Incorreto
            With ex
                Select Case ex.Nome_Campo
                    ' Only an incorrect Data Final is handled; it marks and focuses Dt_Final.
                    Case "Data Final"
                        _Ctrl_Focado = _UC_Rel_Documentos.Dt_Final
                        _UC_Rel_Documentos.Dt_Final.Mensagem_Erro = ex.Message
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
