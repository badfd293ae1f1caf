' User control that frees all active user sessions once a counter-password is confirmed. On OK it
' checks the counter-password and asks the user to confirm. It then disconnects everyone through
' the parent screen's controller and logs the action with this computer's MAC address and name.
' Finally it flags the parent to exit and closes it. Back or Escape hides the control and returns
' focus to the parent's exit button.
Imports System.Windows
Imports System.Windows.Input
Imports S9_Funcoes
Imports S9_Ambiente
Imports S9_Utilitarios_Dados.Funcoes_Util_Dados

Public Class UC_Remover_Usuarios_Contra_Senha

#Region "Propriedades"
    ''' <summary>
    ''' Parent window; it must be set before any handler runs, since every handler here ends up
    ''' dereferencing it.
    ''' </summary>
    Public Property Tela_Pai As Tela_Remover_Usuarios_Ativos
#End Region

    Private Sub B_Voltar_Click() Handles B_Voltar.Click
        ' The lambda passed in moves focus back to the parent's exit button.
        S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub() Tela_Pai.B_Sair_Sistema.Focus(), False, Nothing)
    End Sub

    Private Sub B_Ok_Click(sender As Object, e As RoutedEventArgs) Handles B_Ok.Click

        Try

            ' The sessions still open today are freed only with a counter-password the licence server confirms.
            If Not S9_Classes.Classe_Usuarios_Ativos.Contra_Senha_Confere(Senha_Fornecida.Text) Then
                ' The field is marked with the error text and a dialog is shown; the method then
                ' stops without disconnecting anyone.
                Senha_Fornecida.Mensagem_Erro = "Contra-senha inválida."
                Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Contra-senha inválida.", Botao_Padrao:=B_Ok)
                Exit Sub
            End If

            Dim Mensag = "Ao desconectar todos será necessário sair do sistema em todos os computadores e entrar novamente. Deseja prosseguir ?"

            ' Only a "Não" result aborts; "Não" is also the default answer, so a plain dismissal
            ' keeps everyone connected.
            If Dialogo_Modal.Mostrar("Atenção", Mensag, B_Ok, {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não") = "Não" Then
                Exit Sub
            End If

            ' The disconnect runs before logging, so if it throws, the catch shows the message and
            ' nothing is logged or closed.
            Tela_Pai.Controlador.Desconectar_Usuarios_Ativos(True)

            ' Records which computer triggered the disconnect, as the automatic disconnect logs it.
            Gravar_Log(Modulo_Log.Configuracoes,
                       Enumerador.Tela_Origem_Logs.Manutencao,
                       Tipo_Log.Cancelamento,
                       Nivel_Log.Minimo,
                        "Todos usuários foram desconectados manualmente pelo MAC " & Ambiente.Computador_Atual.MAC_Address,
                        , ,
                        "Computador: " & System.Environment.MachineName &
                         ", Sistema: " & Tela_Pai.Controlador.Tipo_Sistema,
                        S9_Ambiente.Ambiente.Filial_Atual.Instancia.Ordem)

            Dialogo_Modal.Mostrar("Atenção", "Todos usuários foram desconectados. Saia e entre novamente no sistema.",
                    Botao_Padrao:=B_Ok)

            ' The flag is set before Close, so it is already true while the parent closes.
            Tela_Pai.Sair_Sistema = True
            Tela_Pai.Close()

        Catch ex As Exception

            ' Any failure in the check, the disconnect or the logging ends here with its message,
            ' and the parent stays open.
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Botao_Padrao:=B_Ok)

        End Try

    End Sub

    Private Sub UC_Remover_Usuarios_Contra_Senha_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' Escape takes the same path as the Back button.
        If e.Key = Key.Escape Then

            B_Voltar_Click()

        End If

    End Sub

End Class
