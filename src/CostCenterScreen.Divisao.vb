Imports System.Windows.Input
Imports S9_Classe_Dados
Imports S9_Funcoes

Partial Public Class CostCenterScreen

    ''' <summary>
    ''' A double click on a department of the division opens its share of the centre's costs for editing
    ''' (UC_Nova_Divisao_Custos_Departamento), which writes it at once.
    ''' </summary>
    Private Sub Lista_Divisao_Custos_Departamento_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles Lista_Divisao_Custos_Departamento.MouseDoubleClick
        Dim Departamento = TryCast(Lista_Divisao_Custos_Departamento.SelectedItem, View_Centro_Custo_Departamento)
        ' Only a department already written with the centre has a share to edit.
        If Departamento Is Nothing OrElse Departamento.Ordem = 0 Then Exit Sub
        Dim Divisao = Controlador.Controlador_Departamento
        Dim Ordem = Departamento.Ordem
        If Not Divisao.Acha1(Function(D) D.Ordem = Ordem, Nothing, True) Then Exit Sub
        Divisao.Detalhe_Departamento.Valor_Salvar = Divisao.Linha.Ordem_Departamento
        Dim Tela As New UC_Nova_Divisao_Custos_Departamento(True) With {.Tela_Pai = Me, .DataContext = Divisao}
        Modulo_Animacoes.Exibir_Tela(Tela, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
    End Sub

End Class
