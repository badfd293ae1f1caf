' Deletes the messages in the current folder, either for the logged-in user or for a chosen
' employee, while a busy indicator is shown. The handler validates the form through the message
' controller, reloads that folder's list, passes the reloaded list to the controller's deletion
' call, and then refreshes the same employee's folders. A validation error marks the field it
' names and moves focus there, and any failure ends in a warning dialog.
Imports System.Windows.Controls
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao
Imports S9_Excecao.Excecoes
Imports S9_Funcoes
Imports S9_Utilitarios_Dados

Partial Public Class UC_Escritorio_Mensagem_Configuracao_Mensagens
    Inherits UserControl

    <MetodoAcaoTela("Apagar")>
    Public Async Function B_Apagar_Async() As Task
        Dim Halo As New Espera_Circular
        Await Modulo_Animacoes.Exibir_TelaAsync(Halo, Me.Tela_Raiz, Me.Tela_Em_Si)
        ' This is where the dialog puts focus: the delete button by default, replaced by whichever
        ' field a validation error names.
        Dim oCampoFoco As Object = B_Apagar
        Dim sMensagem As String = ""

        Try
            ' Validation runs first, so an invalid form throws before any search or deletion
            ' happens.
            Me.Controlador_Mensagem.Valida_Campos_Gerenciador()

            If Me.ComboBoxItem_Minhas.IsSelected Then
                Await Me.Controlador_Mensagem.Pesquisar_Mensagens_Pasta_Selecionada(Ambiente.Usuario_Atual.Instancia.Ordem, Me.Controlador_Mensagem.Pasta_Atual, False)
            Else
                Await Me.Controlador_Mensagem.Pesquisar_Mensagens_Pasta_Selecionada(CInt(Me.Controlador_Mensagem.Detalhe_Funcionario.Valor_Salvar), Me.Controlador_Mensagem.Pasta_Atual, False)
            End If

            ' This uses the same rule as the search above, so the search, the deletion and the
            ' folder refresh all target one employee. A saved value that CInt cannot convert
            ' throws and is caught by the generic handler.
            Dim iOrdem As Integer = 0

            If Me.ComboBoxItem_Minhas.IsSelected Then
                iOrdem = Ambiente.Usuario_Atual.Instancia.Ordem
            Else
                iOrdem = CInt(Me.Controlador_Mensagem.Detalhe_Funcionario.Valor_Salvar)
            End If

            Await Me.Controlador_Mensagem.Exclui_Mensagens_Gerenciador(Me.Controlador_Mensagem.Lista.Cast(Of View_Mensagens)(), iOrdem)

            ' The employee's folder list is refreshed after the deletion.
            Me.Controlador_Mensagem.Pesquisar_Pastas_Funcionario_Gerenciador(iOrdem)

        Catch ex As Excecoes.Validacao.Campo_Obrigatorio_Branco
            Select Case ex.Nome_Campo
                ' A missing folder sets no field error, so focus stays on the delete button and
                ' only the message is shown.
                Case "Pasta"
                Case "Quantidade mensagens"
                    Me.TextBox_Quantidade.Mensagem_Erro = ex.Message
                    oCampoFoco = Me.TextBox_Quantidade
                Case "Dias a manter"
                    Me.TextBox_Dias.Mensagem_Erro = ex.Message
                    oCampoFoco = Me.TextBox_Dias
                Case "Data Inicial"
                    Me.DatePicker_Inicial.Mensagem_Erro = ex.Message
                    oCampoFoco = Me.DatePicker_Inicial
                Case "Data Final"
                    Me.DatePicker_Final.Mensagem_Erro = ex.Message
                    oCampoFoco = Me.DatePicker_Final
            End Select

            sMensagem = ex.Message
        Catch ex As Excecoes.Validacao.Campo_Incorreto
            Select Case ex.Nome_Campo
                Case "Data Inicial"
                    Me.DatePicker_Inicial.Mensagem_Erro = ex.Message
                    oCampoFoco = Me.DatePicker_Inicial
            End Select

            sMensagem = ex.Message
        Catch ex As Exception
            sMensagem = ex.Message
        End Try

        ' The indicator is hidden after the Try block, so it is dismissed on success and on every
        ' caught failure before any dialog opens.
        Await Modulo_Animacoes.Ocultar_TelaAsync(Halo)

        ' An empty message means everything succeeded, and no dialog is shown.
        If Not String.IsNullOrEmpty(sMensagem) Then
            Await Dialogo.ExibirAsync(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", sMensagem, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, oCampoFoco)
        End If
    End Function

End Class
