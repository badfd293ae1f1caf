''' <summary>
''' STAND-IN for the SEFAZ web services of the NF-e and NFC-e (authorisation, status of the service, query of a note,
''' events, number voiding, distribution of the documents addressed to the branch), which are servers of the tax authority reached with the branch's digital certificate and
''' are not part of this program. It stands for a computer that cannot reach them: every request fails with
''' Sem_Comunicacao, so no note is ever authorised, cancelled or voided by it; the notes stay as they were (not sent).
''' </summary>
Public Class Servico_NFe_SEFAZ

    ''' <summary>The SEFAZ could not be reached; the note or request was not processed.</summary>
    Public Class Sem_Comunicacao
        Inherits Exception

        Public Sub New(Servico As String, Optional Endereco As String = "")
            MyBase.New("Não foi possível comunicar com o serviço da SEFAZ (" & Servico & If(String.IsNullOrEmpty(Endereco), "", ": " & Endereco) & "). A solicitação não foi processada.")
        End Sub
    End Class

    ''' <summary>Sends a signed note (or batch) for authorisation; returns the SEFAZ answer (retEnviNFe).</summary>
    Public Function Autorizar(XML_Lote As String, UF As String, Ambiente_Producao As Boolean) As String
        Throw New Sem_Comunicacao("NFeAutorizacao4", Classe_NFe_WebServices.Endereco("55", "Autorizacao_NFe"))
    End Function

    ''' <summary>Asks the situation of a note by its access key; returns retConsSitNFe.</summary>
    Public Function Consultar_Situacao(Chave_Acesso As String, UF As String, Ambiente_Producao As Boolean) As String
        Throw New Sem_Comunicacao("NFeConsultaProtocolo4", Classe_NFe_WebServices.Endereco("55", "Consulta_NFe"))
    End Function

    ''' <summary>Asks the status of the service of the state; returns retConsStatServ.</summary>
    Public Function Consultar_Status_Servico(XML_Consulta As String, UF As String, Ambiente_Producao As Boolean, Modelo As String) As String
        Throw New Sem_Comunicacao("NFeStatusServico4", Classe_NFe_WebServices.Endereco(Modelo, "Status_Servico"))
    End Function

    ''' <summary>Sends an event (cancellation, correction letter, manifestation); returns retEnvEvento.</summary>
    Public Function Enviar_Evento(XML_Evento As String, UF As String, Ambiente_Producao As Boolean) As String
        Throw New Sem_Comunicacao("NFeRecepcaoEvento4", Classe_NFe_WebServices.Endereco("55", "Recepcao_Evento"))
    End Function

    ''' <summary>Asks the documents addressed to the branch, or one note by its key (NFeDistribuicaoDFe); returns retDistDFeInt.</summary>
    Public Function Distribuicao_DFe(XML_Consulta As String, UF As String, Ambiente_Producao As Boolean) As String
        Throw New Sem_Comunicacao("NFeDistribuicaoDFe", Classe_NFe_WebServices.Endereco("55", "Consulta_Destinados"))
    End Function

    ''' <summary>Asks the voiding of a range of numbers; returns retInutNFe.</summary>
    Public Function Inutilizar(XML_Inutilizacao As String, UF As String, Ambiente_Producao As Boolean) As String
        Throw New Sem_Comunicacao("NFeInutilizacao4", Classe_NFe_WebServices.Endereco("55", "Inutilizacao_NFe"))
    End Function

End Class
