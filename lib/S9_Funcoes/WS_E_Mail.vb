''' <summary>
''' STAND-IN for the web service that e-mails a contract's slip (boleto), a server outside this program: it is not
''' reached, so every sending fails and nothing is sent.
''' </summary>
Public Module WS_E_Mail

    Public Sub Envia_E_Mail_Boleto(Contrato As String, Optional E_Mail As String = "")
        Throw New Exception("Não foi possível comunicar com o serviço de envio de boletos. O boleto do contrato " & Contrato & " não foi enviado.")
    End Sub

End Module
