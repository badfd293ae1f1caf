' Closes this message manager view, from the back button or the Escape key, by hiding it and
' refreshing the enclosing messages panel.
Imports System.Windows.Input
Imports JaltaRio_Funcoes
Imports S9_Funcoes

Public Class UC_Mensagens2_Gerenciador

    Private Sub Button_Voltar_Click() Handles Button_Voltar.Click

        ' The result is Nothing when no MessagesPanel ancestor is found, so both later uses check
        ' it.
        Dim _Tela_Mae As MessagesPanel = Arvore_Logica.Localiza_Logical_Parent(Of MessagesPanel)(Me, Nothing)

        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub()
                                                            If _Tela_Mae IsNot Nothing Then _Tela_Mae.Button_Nova_Mensagem.Focus()
                                                        End Sub, False, Nothing)

        If Not _Tela_Mae Is Nothing Then
            ' This runs right after the hide call, without waiting for the focus callback.
            _Tela_Mae.Controlador_Mensagem.Executa_Consultas_Iniciais()
        End If

    End Sub

    Private Sub UC_Mensagens2_Gerenciador_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        Select Case e.Key

            Case Key.Escape

                ' Escape takes the same path as the back button.
                Me.Button_Voltar_Click()

                e.Handled = True

        End Select

    End Sub

End Class
