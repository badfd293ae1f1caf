Partial Public Class Tela_Rel_Lancamentos_Cheques

    ''' <summary>
    ''' Opens the report of the entries read, after the wait screen shows; focus comes back to the print button.
    ''' </summary>
    Private Sub ShowResultsAsync()
        Dispatcher.BeginInvoke(Sub()
                                   S9_Classes.Relatorio.Retorno_Foco = btnImprimir
                                   Controlador.Abrir_Relatorios()
                                   S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Tela_Espera)
                               End Sub)
    End Sub

End Class
