Imports S9_Funcoes

Partial Public Class ReceiptPaymentScreen

    ''' <summary>
    ''' Receives the settlement confirmed (its controller's Receber_Parcela: written as the settlement of the movement
    ''' it was opened for, whose financial part is effected) with the wait shown, then closes the screen. A failure is
    ''' thrown to the caller with the screen still open.
    ''' </summary>
    Public Async Function Receber_Parcela() As Task
        Mostrar_Espera_Circular()
        Try
            Await Task.Run(Sub() Controlador.Receber_Parcela())
        Finally
            Ocultar_Espera_Circular()
        End Try
        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Nothing, False, Nothing)
    End Function

End Class
