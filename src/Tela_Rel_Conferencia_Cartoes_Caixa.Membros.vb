Partial Public Class Tela_Rel_Conferencia_Cartoes_Caixa

    ''' <summary>
    ''' Opens the report of what the register holds, once the wait screen shows, and takes the wait screen away; focus
    ''' comes back to the print button.
    ''' </summary>
    Private Sub ShowScreenAsync()
        ScheduleOpenReport()
        S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Tela_Espera)
    End Sub

End Class
