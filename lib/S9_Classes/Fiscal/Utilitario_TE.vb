''' <summary>
''' The single slip asked for after an NFC-e (the receipt's setting BOLETO_UNICO): when on, the user says whether the
''' sale's instalments go in a single slip.
''' </summary>
Public Class Utilitario_TE

    ''' <summary>False when the single slip is on and the user declines it.</summary>
    Public Shared Function TE_Pedir_Boleto_Unico() As Boolean
        If Not Funcao_Geral.Configuracoes.BOLETO_UNICO Then Return True
        Return S9_Ambiente.Utilitario.Janela_Simples.Pergunta("Emitir as parcelas desta venda em um boleto único?")
    End Function

End Class
