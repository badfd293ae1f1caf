' Resets validation feedback in a selection form's purchase filters when the user changes them.
' The radio handlers pass their enclosing grid to Funcoes.Limpa_Mensagens_Erro whenever any of
' their options becomes checked. The end-field handlers reset the matching start field's messages,
' since a range error shown on the start field may no longer hold once the end changes.
Imports System.Windows.Controls.Primitives
Imports S9_Funcoes

Public Class UC_MalaDireta_Email_Selecao_Compras

    Inherits UserControl


    Public Property Tela_Pai As Tela_MalaDireta_Email_Selecao

    ''' <summary>
    ''' One handler serves all three purchase options, so checking any of them clears feedback in
    ''' Grid_Compras.
    ''' </summary>
    Private Sub Radio_Compras_Checked(sender As Object, e As RoutedEventArgs) Handles Radio_Todos_Compras.Checked,
                                                                                      Radio_Com_Compras.Checked,
                                                                                      Radio_Sem_Compras.Checked

        Funcoes.Limpa_Mensagens_Erro(Grid_Compras)


    End Sub
    Private Sub Radio_Valor_Compras_Check(sender As Object, e As RoutedEventArgs) Handles Radio_Todos_Valor_Compras.Checked,
                                                                                      Radio_Selecao_Valor_Compras.Checked

        Funcoes.Limpa_Mensagens_Erro(Grid_Valor_Compras)

    End Sub

    Private Sub Data_Com_Compras_Final_Data_Selecionada_Changed(sender As Object, e As RoutedEventArgs) Handles Data_Com_Compras_Final.Data_Selecionada_Changed
        ' Both messages are cleared only when an error is set; a warning alone on the start field
        ' is left in place.
        If Not String.IsNullOrEmpty(Data_Com_Compras_Inicial.Mensagem_Erro) Then
            Data_Com_Compras_Inicial.Mensagem_Erro = ""
            Data_Com_Compras_Inicial.Mensagem_Atencao = ""
        End If
    End Sub
    ''' <summary>
    ''' Follows the same rule as the date range, applied to the value range.
    ''' </summary>
    Private Sub Valor_Compras_Final_Data_Selecionada_Changed(sender As Object, e As RoutedEventArgs) Handles Valor_Compras_Final.Data_Selecionada_Changed
        If Not String.IsNullOrEmpty(Valor_Compras_Inicial.Mensagem_Erro) Then
            Valor_Compras_Inicial.Mensagem_Erro = ""
            Valor_Compras_Inicial.Mensagem_Atencao = ""
        End If
    End Sub

End Class
