' Shows or collapses the IPI values grid according to the configuration attached to whichever CST
' entry is picked in the IPI combo box.
Imports S9_Classes
Imports S9_Utilitarios_Dados

Public Class UC_NFe_Complementar_Detalhes_IPI

    Private Sub Prepara_Interface(ByVal Opcoes As S9_Classes.Configuracoes_Tela_IPI)
        If Opcoes.Configuracao.Exibir_IPI Then
            Me.Grid_Valores_IPI.Visibility = Windows.Visibility.Visible
        Else
            Me.Grid_Valores_IPI.Visibility = Windows.Visibility.Collapsed
        End If
    End Sub

    Private Sub ComboBox_CST_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles ComboBox_CST_IPI.SelectionChanged
        ' Clearing the selection leaves the grid's current visibility unchanged.
        If Me.ComboBox_CST_IPI.SelectedItem Is Nothing Then Exit Sub
        Dim linha As Fonte_Dados_IPI = Me.ComboBox_CST_IPI.SelectedItem
        Prepara_Interface(linha.Configuracao)
    End Sub

End Class
