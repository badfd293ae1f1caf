' Runs the print action of this screen, which holds its own filter controls. A circular wait
' screen kept in the Tela_Espera field covers the window while _Controlador searches the accounts
' and opens the report; only then is the print logged. Validation exceptions are routed by type
' and Nome_Campo to Data_De, Data_Ate, Filial, Cbo_Filtro_Data or Cbo_Tipo_Relatorio, which get
' the message and focus as the wait screen hides. Anything else ends in a message box.
Imports System.Windows
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Funcoes

''' <summary>
''' Lógica interna para Tela_Rel_Contas_A_Pagar_Pagas.xaml
''' </summary>
Partial Public Class Tela_Rel_Contas_A_Pagar_Pagas
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

    Private Async Sub _Imprimir_Click_000(sender As Object, e As RoutedEventArgs) Handles btnImprimir.Click
        Tela_Espera = New Espera_Circular
        Modulo_Animacoes.Exibir_Tela(Tela_Espera, Tela_Raiz, Tela_Em_Si, True)

        ' Declared As Object so the late-bound Mensagem_Erro calls below compile for any control
        ' type; this relies on Option Strict being Off.
        Dim _Ctrl_Focado As Object = Nothing
        Dim _Log As String = ""

        Try
            Await _Controlador.Pesquisar_Contas()

            S9_Classes.Relatorio.Retorno_Foco = btnImprimir
            _Controlador.Abrir_Relatorio()

            ' Logged after Abrir_Relatorio, so a failure while opening the report writes no log
            ' entry.
            _Log = "Imprimiu relatório - " & JaltaRio_Funcoes.Ex_Enumeradores.Ler_Nome(_Controlador.Tipo)
            ' The entry goes to the Financeiro module. The screen value is
            ' Tela_Relatorio_A_Pagar_Geral for the A_Pagar type and Tela_Relatorio_A_Contas for
            ' every other type.
            S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.Financeiro, If(_Controlador.Tipo_Relatorio = S9_Ambiente.Enumerador.Relatorios.Tipo_Relatorios_Contas.A_Pagar, S9_Classe_Dados.Util.Log.Enum.Telas.Tela_Relatorio_A_Pagar_Geral, S9_Classe_Dados.Util.Log.Enum.Telas.Tela_Relatorio_A_Contas), S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Imprimir, _Log)

            Modulo_Animacoes.Ocultar_Tela(Tela_Espera)
        Catch ex As Campo_Obrigatorio_Branco
            With ex
                Select Case ex.Nome_Campo
                    Case "Data Inicial"
                        _Ctrl_Focado = Data_De
                        Data_De.Mensagem_Erro = ex.Message
                    Case "Data Final"
                        _Ctrl_Focado = Data_Ate
                        Data_Ate.Mensagem_Erro = ex.Message
                End Select
            End With
            Modulo_Animacoes.Ocultar_Tela(Tela_Espera, Foco:=_Ctrl_Focado)
        Catch ex As Campo_Corporate
            With ex
                Select Case ex.Nome_Campo
                    Case "Filial"
                        _Ctrl_Focado = Filial
                        _Ctrl_Focado.Mensagem_Erro = ex.Message
                    Case "Data"
                        _Ctrl_Focado = Cbo_Filtro_Data
                        _Ctrl_Focado.Mensagem_Erro = ex.Message
                    Case "Tipo"
                        _Ctrl_Focado = Cbo_Tipo_Relatorio
                        Cbo_Tipo_Relatorio.Mensagem_Erro = ex.Message
                End Select
            End With
            Modulo_Animacoes.Ocultar_Tela(Tela_Espera, Foco:=_Ctrl_Focado)
        Catch ex As Campo_Incorreto
            With ex
                Select Case ex.Nome_Campo
                    ' Campo_Incorreto carries the name Filial Acesso rather than Filial here, and
                    ' its message is shown on the Filial control.
                    Case "Filial Acesso"
                        _Ctrl_Focado = Filial
                        Filial.Mensagem_Erro = ex.Message
                End Select
            End With
            Modulo_Animacoes.Ocultar_Tela(Tela_Espera, Foco:=_Ctrl_Focado)
        Catch ex As Exception
            ' Any other failure hides the wait screen and shows the error message.
            Modulo_Animacoes.Ocultar_Tela(Tela_Espera)
            MessageBox.Show(ex.Message)
        End Try
    End Sub

End Class
