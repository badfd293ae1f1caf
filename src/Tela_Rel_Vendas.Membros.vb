Partial Public Class Tela_Rel_Vendas

    ''' <summary>
    ''' Opens the report of the sales read, once the wait screen shows, and takes the wait screen away; focus comes
    ''' back to the print button.
    ''' </summary>
    Private Sub ShowResultsAsync()
        ScheduleOpenReports()
        S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Tela_Espera)
    End Sub

End Class
