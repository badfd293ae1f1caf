Partial Public Class Tela_Rel_Varias_Filiais

    ''' <summary>
    ''' Opens the report of the stock read, once the wait screen shows, and takes the wait screen away; focus comes
    ''' back to the print button.
    ''' </summary>
    Private Sub StartAsyncDisplay()
        QueueOpenReports()
        S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(_Tela_Espera)
    End Sub

End Class
