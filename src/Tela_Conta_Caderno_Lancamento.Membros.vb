Imports System.Windows.Controls

Partial Public Class Tela_Conta_Caderno_Lancamento

    ''' <summary>The entry chosen in the results is the one the fields edit (clean until changed).</summary>
    Private Sub DataGrid_Resultados_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles DataGrid_Resultados.SelectionChanged
        If Me.DataGrid_Resultados.SelectedItem Is Nothing Then Exit Sub
        Me.Controlador.Linha = Me.DataGrid_Resultados.SelectedItem
        _DChecker.Start()
    End Sub

End Class
