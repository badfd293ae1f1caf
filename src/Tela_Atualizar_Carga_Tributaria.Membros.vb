Imports System.Windows

' The tax burden screen's grids show their add-code button in the selected row's cell (a button given in a cell style,
' where the markup compiler takes no handler): its click reaches the grid, which hands it to the screen's
' Adicionar_NCM / Adicionar_NBS; the grid's other buttons (its column headers) do not open them. The two grids share
' one place in the markup: the one of the option chosen is shown, with its save button.
Partial Public Class Tela_Atualizar_Carga_Tributaria

    Private Sub Mostrar_Grade_Da_Opcao() Handles ComboBox_Opcoes.SelectionChanged, Me.Loaded
        ' The list chooses its option while the markup is still being read, before the grids are.
        If DataGrid_Corrigir_NBS Is Nothing OrElse B_Gravar_NBS Is Nothing Then Exit Sub
        Dim Produtos = CStr(ComboBox_Opcoes.SelectedValue) = "2"
        DataGrid_Corrigir.Visibility = If(Produtos, Visibility.Visible, Visibility.Collapsed)
        B_Gravar.Visibility = DataGrid_Corrigir.Visibility
        DataGrid_Corrigir_NBS.Visibility = If(Produtos, Visibility.Collapsed, Visibility.Visible)
        B_Gravar_NBS.Visibility = DataGrid_Corrigir_NBS.Visibility
    End Sub

    Private Sub Botao_Detalhe_NCM_Click(sender As Object, e As RoutedEventArgs)
        If TypeOf e.OriginalSource Is JaltaRioControls.JaltaRioButton Then Adicionar_NCM(sender, e)
    End Sub

    Private Sub Botao_Detalhe_NBS_Click(sender As Object, e As RoutedEventArgs)
        If TypeOf e.OriginalSource Is JaltaRioControls.JaltaRioButton Then Adicionar_NBS(sender, e)
    End Sub

End Class
