Partial Public Class Tela_Movimento_Layout_Saida_Mercado_Fiscal

    ''' <summary>Once the screen shows, the fields the fiscal sale does not use are hidden.</summary>
    Private Sub Tela_Movimento_Saida_Fiscal_Loaded(sender As Object, e As RoutedEventArgs)
        Esconde_Campos_Fiscal()
    End Sub

End Class
