' Saves the release loaded in the branch release screen and closes it as confirmed on success.
' Validation exceptions carry a field name. That name picks the matching input control, which gets
' the error text and is passed to the dialog as its target element. Names not listed fall back to
' B_Ok, and other exceptions always use B_Ok.
Imports JaltaRioControls
Imports S9_Excecao
Imports S9_Funcoes

Partial Public Class Tela_Liberacao_Por_Filial

#Region "Métodos Void"

#Region "Geral"

    Private Async Sub B_Salvar_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        ' Holds the element handed to the dialog. It starts as B_Ok and is replaced only when the
        ' field name matches a known control.
        Dim Erro As Object
        Try
            Await Me.Controlador.Gravar_Liberacao_Carregada()
            ' This is skipped whenever the save throws, so the screen stays open to show the
            ' error.
            Call Me.Fechou_Ok()
        Catch ex As Excecoes.Validacao.Campo_Obrigatorio_Branco
            Dim texto_erro As String = ex.Message
            Erro = Me.B_Ok
            ' For example, Nome_Campo "Data Validade" puts the message on Data_Validade and
            ' targets it. A name such as "Liberação 1" matches no case, so B_Ok stays the target
            ' and no control shows the message.
            Select Case ex.Nome_Campo
                Case "Liberação 2"
                    Me.Liberacao2.Mensagem_Erro = texto_erro
                    Erro = Me.Liberacao2
                Case "Liberação 3"
                    Me.Liberacao3.Mensagem_Erro = texto_erro
                    Erro = Me.Liberacao3
                Case "Liberação 4"
                    Me.Liberacao4.Mensagem_Erro = texto_erro
                    Erro = Me.Liberacao4
                Case "Data Validade"
                    Me.Data_Validade.Mensagem_Erro = texto_erro
                    Erro = Me.Data_Validade
            End Select
            S9_Funcoes.Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", texto_erro, Nothing, Nothing, False, "", 1, Nothing, CType(Erro, System.Windows.UIElement), Nothing, "", System.Windows.TextAlignment.Center, False, True, False)
        Catch ex As Excecoes.Validacao.Campo_Incorreto
            Dim texto_erro As String = ex.Message
            Erro = Me.B_Ok
            Select Case ex.Nome_Campo
                Case "Liberação 2"
                    Me.Liberacao2.Mensagem_Erro = texto_erro
                    Erro = Me.Liberacao2
                Case "Liberação 3"
                    Me.Liberacao3.Mensagem_Erro = texto_erro
                    Erro = Me.Liberacao3
                Case "Liberação 4"
                    Me.Liberacao4.Mensagem_Erro = texto_erro
                    Erro = Me.Liberacao4
                Case "Data Validade"
                    Me.Data_Validade.Mensagem_Erro = texto_erro
                    Erro = Me.Data_Validade
            End Select
            S9_Funcoes.Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", texto_erro, Nothing, Nothing, False, "", 1, Nothing, CType(Erro, System.Windows.UIElement), Nothing, "", System.Windows.TextAlignment.Center, False, True, False)
        Catch ex As Exception
            S9_Funcoes.Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", 1, Nothing, Me.B_Ok, Nothing, "", System.Windows.TextAlignment.Center, False, True, False)
        End Try
    End Sub

#End Region

#End Region

End Class
