''' <summary>
''' STAND-IN for the web services of the cities that authorise the NFS-e (sending of RPS batches, query of their
''' answer, cancellation), servers of each city reached with the branch's digital certificate and not part of this
''' program. It stands for a computer that cannot reach them: every request fails, so no NFS-e is ever authorised by it.
''' </summary>
Public Class Servico_NFSe_Prefeitura

    ''' <summary>Sends a batch with the RPS (its XML) to the city.</summary>
    Public Sub Enviar_Lote_RPS(XML_Lote As String, Numero_RPS As Integer, CNPJ_Prestador As String)
        Throw New Servico_NFe_SEFAZ.Sem_Comunicacao("NFS-e da prefeitura")
    End Sub

    ''' <summary>Asks the city the answer to the RPS sent (number of the NFS-e, verification code, link).</summary>
    Public Function Consultar_Lote_RPS(Numero_RPS As Integer, CNPJ_Prestador As String) As String
        Throw New Servico_NFe_SEFAZ.Sem_Comunicacao("NFS-e da prefeitura")
    End Function

End Class
