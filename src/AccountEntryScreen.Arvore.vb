Imports System.Windows.Input
Imports S9_Funcoes

Partial Public Class AccountEntryScreen

    ''' <summary>
    ''' F9 on a listed account shows it as a tree (UC_Financeiro_Visualizar_TreeView): the account with those related to
    ''' it, the installments made from each, and the renegotiations they went into.
    ''' </summary>
    Private Sub Visualizar_Arvore_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.Key <> Key.F9 OrElse Not DataGrid_Resultados.IsEnabled Then Exit Sub
        Dim Conta = TryCast(DataGrid_Resultados.SelectedItem, S9_Classe_Dados.IFinanceiro_Contas)
        If Conta Is Nothing OrElse Conta.Ordem = 0 Then Exit Sub
        e.Handled = True
        Dim Tela As New UC_Financeiro_Visualizar_TreeView(Conta.Ordem, Controlador.Tipo_RecPag, DataGrid_Resultados, "Contas Relacionadas")
        Modulo_Animacoes.Exibir_Tela(Tela, Tela_Raiz, Tela_Em_Si, True, 200, 0, True, Nothing, Nothing, True, Nothing)
    End Sub

End Class
