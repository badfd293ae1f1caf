' Shows a blocked-card warning for the current branch by setting the message as the header card
' box's error and showing it in a smaller, centered modal dialog.
Imports System.Windows
Imports S9_Recursos

Partial Public Class CardBlockedScreen
    Inherits System.Windows.Controls.UserControl

#Region "Dialogos Show"
    Public Async Function Exibir_Dialogo_Confirmacao_Excluir() As Task
        Dim text_msg As String = "Este cartão está bloqueado para esta filial."
        Me.TextBox_Cartao_Cabecalho.Mensagem_Erro = text_msg
        Await S9_Funcoes.Dialogo.ExibirAsync(_Container_Raiz, _Container_Desabilitar, "Atenção", text_msg, Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Menor, Nothing, Me.TextBox_Cartao_Cabecalho, "", TextAlignment.Center, False, True, False)
    End Function
#End Region

End Class
