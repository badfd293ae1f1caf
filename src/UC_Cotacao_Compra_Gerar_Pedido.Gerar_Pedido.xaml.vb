' Generates a purchase order from the parent screen's quotation controller while the parent shows
' a circular wait, then removes that wait before any result or error is shown. Per-item failures
' returned as a dictionary are listed in an error view; thrown validation or other exceptions
' become a dialog.
Imports System.Windows
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Excecao.Excecoes.Validacao

Partial Public Class UC_Cotacao_Compra_Gerar_Pedido

    Private Async Function Gerar_Pedido() As Task
        Tela_Pai.Insere_Espera_Circular()
        Funcoes.Limpa_Mensagens_Erro(Me)
        Dim Erros As Dictionary(Of Movimento_Item, Exception) = Nothing
        Try
            Erros = Await Tela_Pai.Controlador_Cotacao.Gerar_Pedido()
            Remover_Espera_Pai()
            ' Nothing or an empty dictionary means no item failed, so nothing is shown.
            If Erros IsNot Nothing AndAlso Erros.Count > 0 Then
                UC_Movimento_Erro_Item_Nao_Importado.Exibir(Erros, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Erros ao gerar pedido", Button_Gerar_Pedido)
            End If
        Catch ex As Campo_Obrigatorio_Branco
            Dim Foco As Object = Button_Gerar_Pedido
            ' A blank "Operação" field moves focus to the operation search box and marks it with
            ' the message; other fields keep focus on the generate button.
            If ex.Nome_Campo = "Operação" Then
                Foco = Operacao_Busca
                Operacao_Busca.Mensagem_Erro = ex.Message
            End If
            Remover_Espera_Pai()
            Dialogo.Exibir(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, CType(Foco, UIElement), Nothing, "", TextAlignment.Center, False, True, False)
        Catch ex As Campo_Incorreto
            Remover_Espera_Pai()
            Dialogo.Exibir(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Button_Gerar_Pedido, Nothing, "", TextAlignment.Center, False, True, False)
        Catch ex As Exception
            Remover_Espera_Pai()
            Dialogo.Exibir(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Button_Gerar_Pedido, Nothing, "", TextAlignment.Center, False, True, False)
        End Try
    End Function

End Class
