' Sends the step's email behind a circular wait screen, then hides it, writes the log and goes
' back; if sending fails, the wait screen is hidden and an error dialog shows the message.
' Finalizar_Passo instead confirms the step for the parent's selected accounts through the
' parent's controller, then logs and goes back the same way.
Imports System.Windows
Imports S9_Classes
Imports S9_Funcoes

Partial Public Class UC_Passo_Email

#Region "Botões"

    Private Async Sub Btn_Enviar_Email_Click(sender As Object, e As RoutedEventArgs)

        Dim Tela_Espera As New Espera_Circular
        Modulo_Animacoes.Exibir_Tela(Tela_Espera, _Tela_Pai.Tela_Raiz)

        Try
            Await Controlador.Enviar_Email

            Modulo_Animacoes.Ocultar_Tela(Tela_Espera)

            Gravar_Log()
            Voltar_Apos_Sucesso()

        Catch ex As Exception
            ' The dialog is built in the hide callback, so it shows only once the wait screen has
            ' gone.
            Modulo_Animacoes.Ocultar_Tela(Tela_Espera, 300, 0, True, Sub()
                                                                        Dim Dialogo As New Dialogo(_Tela_Pai.Tela_Raiz, Tela_Em_Si, "Erro ao enviar E-mail", ex.Message)
                                                                    End Sub)
        End Try

    End Sub

#End Region

    Private Async Function Finalizar_Passo() As Task
        Await _Tela_Pai.Controlador.Confirmar(Of Classe_Cobranca_Manutencao_Passo_Email)(Controlador, _Tela_Pai.Contas_Selecionadas)
        Gravar_Log()
        Voltar_Apos_Sucesso()
    End Function

End Class
