Imports System.Windows

' The tax burden screen's grids show their add-code button in the selected row's cell (a button given in a cell style,
' where the markup compiler takes no handler): its click reaches the grid, which hands it to the screen's
' Adicionar_NCM / Adicionar_NBS; the grid's other buttons (its column headers) do not open them.
Partial Public Class Tela_Atualizar_Carga_Tributaria

    Private Sub Botao_Detalhe_NCM_Click(sender As Object, e As RoutedEventArgs)
        If TypeOf e.OriginalSource Is JaltaRioControls.JaltaRioButton Then Adicionar_NCM(sender, e)
    End Sub

    Private Sub Botao_Detalhe_NBS_Click(sender As Object, e As RoutedEventArgs)
        If TypeOf e.OriginalSource Is JaltaRioControls.JaltaRioButton Then Adicionar_NBS(sender, e)
    End Sub

End Class
