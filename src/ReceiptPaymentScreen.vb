' Turns an error from the receipt/payment flow into a warning dialog.
' Exibir_Dialogo_Confirmar_Erro checks the exception's type and, for validation errors, its
' Nome_Campo field name. It then marks the matching control with the message, may switch the
' slider panel or show the summary, and picks the element to pass as focus. Each handled branch
' sets Confirmar_Habilitado back to True before calling Exibir_DialogoAsync, which resolves the
' containers and forwards to S9_Funcoes.Dialogo.ExibirAsync.
Imports System.Windows
Imports S9_Funcoes

Partial Public Class ReceiptPaymentScreen
    Inherits System.Windows.Controls.UserControl

#Region "Dialogos Show"
    ''' <summary>
    ''' ex is typed Object, so Nome_Campo and Message are late-bound and resolved at runtime; a
    ''' value that is neither one of the checked types nor an Exception falls through every branch
    ''' and shows no dialog.
    ''' </summary>
    Public Async Function Exibir_Dialogo_Confirmar_Erro(ByVal ex As Object) As Task
        Dim focus As UIElement = B_Receber
        If TypeOf ex Is S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco Then
            Confirmar_Habilitado = True
            ' Field names are compared as exact strings. For example, "Plano de Contas 3" shows
            ' the summary, marks Plano3_Busca and focuses it; a name matching no Case leaves focus
            ' on B_Receber, but the dialog below still shows.
            Dim msg_error As Object = ex.Nome_Campo
            Select Case msg_error

                Case "Caixa"
                    focus = Caixa_Busca
                    Caixa_Busca.Mensagem_Erro = ex.Message
                Case "Conta Bancária"
                    ' The money panel is selected first, then fetched back from the slider so that
                    ' its Conta_Banc_Busca can be marked and focused.
                    Slider_Menu.Seleciona_UserControl(Of UC_Rec_Dinheiro_v2)(_UC_Rec_Dinheiro, Nothing)
                    Dim tela As UC_Rec_Dinheiro_v2 = Slider_Menu.Retorna_UserControl(Of UC_Rec_Dinheiro_v2)()
                    focus = tela.Conta_Banc_Busca
                    tela.Conta_Banc_Busca.Mensagem_Erro = ex.Message
                Case "Plano de Contas 3"
                    Exibe_Resumo = True
                    Plano3_Busca.Mensagem_Erro = ex.Message
                    focus = Plano3_Busca
                Case "Descrição"
                    Exibe_Resumo = True
                    Descricao.Mensagem_Erro = ex.Message
                    focus = Descricao
                Case "Vencimento"
                    Exibe_Resumo = True
                    Me.Vencimento.Mensagem_Erro = ex.Message
                    focus = Vencimento

            End Select
            Await Exibir_DialogoAsync("Atenção", ex.Message, focus)
        ElseIf TypeOf ex Is S9_Excecao.Excecoes.Validacao.Campo_Incorreto Then
            Confirmar_Habilitado = True
            Dim msg_error As Object = ex.Nome_Campo
            Select Case msg_error

                Case "Crédito"
                    Slider_Menu.Seleciona_UserControl(Of CreditReceiptView)(Nothing, Nothing)
                    focus = Slider_Menu.Retorna_UserControl(Of CreditReceiptView)().TextBox_Valor_Credito
                Case "Desconto"
                    ' Desconto, Juros and Multa are marked only when receiving; when paying, no
                    ' control is marked and focus stays on B_Receber.
                    If Controlador.Tipo_Recebimento_Pagamento = S9_Ambiente.Enumerador.Financeiro.Pagar_Receber.Receber Then
                        Exibe_Resumo = True
                        focus = Valor_Desconto_Cobrado
                        Me.Valor_Desconto_Cobrado.Mensagem_Erro = ex.Message
                    End If
                Case "Juros"
                    If Controlador.Tipo_Recebimento_Pagamento = S9_Ambiente.Enumerador.Financeiro.Pagar_Receber.Receber Then
                        Exibe_Resumo = True
                        focus = Valor_Juros_Cobrado
                        Me.Valor_Juros_Cobrado.Mensagem_Erro = ex.Message
                    End If
                Case "Multa"
                    If Controlador.Tipo_Recebimento_Pagamento = S9_Ambiente.Enumerador.Financeiro.Pagar_Receber.Receber Then
                        Exibe_Resumo = True
                        focus = Valor_Multa_Cobrado
                        Me.Valor_Multa_Cobrado.Mensagem_Erro = ex.Message
                    End If
                Case "Conta Caderno"
                    ' Applies only to payments; the error is set on the money panel's Conta
                    ' Caderno box before that panel is selected.
                    If Controlador.Tipo_Recebimento_Pagamento = S9_Ambiente.Enumerador.Financeiro.Pagar_Receber.Pagar Then
                        Slider_Menu.Retorna_UserControl(Of UC_Rec_Dinheiro_v2)().TextBox_Conta_Caderno.Mensagem_Erro = ex.Message
                        focus = Slider_Menu.Retorna_UserControl(Of UC_Rec_Dinheiro_v2)().TextBox_Conta_Caderno
                        Slider_Menu.Seleciona_UserControl(Of UC_Rec_Dinheiro_v2)(Nothing, Nothing)
                    End If
            End Select
            Await Exibir_DialogoAsync("Atenção", ex.message, focus)
        ElseIf TypeOf ex Is S9_Excecao.Excecoes.Validacao.Valor_Invalido Then
            Confirmar_Habilitado = True
            Dim msg_error As Object = ex.Nome_Campo
            ' Only the "Valor Recebimento Pagamento" name shows a dialog; any other Valor_Invalido
            ' field re-enables confirmation without a message.
            Select Case msg_error

                Case "Valor Recebimento Pagamento"
                    Await Exibir_DialogoAsync("Atenção", ex.Message, focus)
            End Select
        ElseIf TypeOf ex Is S9_Excecao.Excecoes.Permissao.Funcionario_Acesso_Nao_Autorizado Then
            Confirmar_Habilitado = True
            focus = Caixa_Busca
            Caixa_Busca.Mensagem_Erro = ex.Message
            Await Exibir_DialogoAsync("Atenção", ex.message, focus)
        ElseIf TypeOf ex Is SqlClient.SqlException AndAlso DirectCast(ex, SqlClient.SqlException).Number = 1205 Then
            Confirmar_Habilitado = True
            Await Exibir_DialogoAsync("Atenção", "Outro usuário acessando o banco no momento. " & vbCrLf & "Tente novamente.", focus)
        ElseIf TypeOf ex Is Exception Then
            Confirmar_Habilitado = True
            Await Exibir_DialogoAsync("Atenção", ex.Message, focus)
        End If
    End Function

    Public Async Function Exibir_DialogoAsync(ByVal Titulo As String, ByVal Mensagem As String, ByVal focus As UIElement) As Task
        Dim raiz = _Container_Raiz
        Dim desabilitar = _Container_Desabilitar
        ' Falls back to Tela_Raiz and Tela_Em_Si separately, e.g. a null _Container_Raiz uses
        ' Tela_Raiz while a set _Container_Desabilitar is still used.
        If raiz Is Nothing Then
            raiz = Tela_Raiz
        End If
        If desabilitar Is Nothing Then
            desabilitar = Tela_Em_Si
        End If
        Await S9_Funcoes.Dialogo.ExibirAsync(raiz, desabilitar, Titulo, Mensagem, Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Menor, Nothing, focus, "", TextAlignment.Center, False, True, False)
    End Function

#End Region

End Class
