Imports System.Xml.Linq
Imports S9_Ambiente

''' <summary>
''' STAND-IN for the web services of the cities that authorise the NFS-e (sending of RPS batches and the query of their
''' answer), which are servers of each city and are not part of this program. It does their work from what it is sent:
''' a batch (ABRASF layout) of the provider's CNPJ has each of its RPS made an NFS-e, numbered in the provider's
''' sequence with a verification code, and the query of the batch answers them; a batch of another provider, or sent
''' again, is refused. The NFS-e are kept in the file Servico_NFSe_Prefeitura.xml beside the program.
''' </summary>
Public Class Servico_NFSe_Prefeitura

    Private Shared ReadOnly N As XNamespace = Classe_Movimento_NFSe.Namespace_ABRASF
    Private ReadOnly _Arquivo As String = IO.Path.Combine(Ambiente.Sistema.StartUpPath, "Servico_NFSe_Prefeitura.xml")
    Private ReadOnly _Base As XElement

    Public Sub New()
        _Base = If(IO.File.Exists(_Arquivo), XElement.Load(_Arquivo), New XElement("Prefeitura"))
    End Sub

    ''' <summary>Sends a batch with the RPS (its XML) to the city; its refusal is thrown with the city's reason.</summary>
    Public Sub Enviar_Lote_RPS(XML_Lote As String, Numero_RPS As Integer, CNPJ_Prestador As String)
        Dim CNPJ = JaltaRio_Funcoes.Extensoes_String.Somente_Numeros(If(CNPJ_Prestador, ""))
        Dim Lote = XElement.Parse(XML_Lote).Element(N + "LoteRps")
        If Lote Is Nothing OrElse Lote.Element(N + "CpfCnpj")?.Value <> CNPJ Then Throw New InvalidOperationException("E46 - O CNPJ do prestador não confere com o do lote.")
        If _Base.Elements("NFSe").Any(Function(X) X.@CNPJ = CNPJ AndAlso X.@Lote = CStr(Numero_RPS)) Then Throw New InvalidOperationException("E10 - O RPS " & Numero_RPS & " já foi informado.")
        For Each Declaracao In Lote.Descendants(N + "InfDeclaracaoPrestacaoServico")
            _Base.Add(New XElement("NFSe", New XAttribute("CNPJ", CNPJ), New XAttribute("Lote", Numero_RPS),
                                   New XAttribute("Numero", _Base.Elements("NFSe").Count(Function(X) X.@CNPJ = CNPJ) + 1),
                                   New XAttribute("Codigo", Guid.NewGuid().ToString("N").Substring(0, 9).ToUpperInvariant()), New XAttribute("Data", Date.Now), Declaracao))
        Next
        _Base.Save(_Arquivo)
    End Sub

    ''' <summary>Asks the city the answer to the RPS sent: the NFS-e of the batch (number, verification code, issue), or the reason there is none.</summary>
    Public Function Consultar_Lote_RPS(Numero_RPS As Integer, CNPJ_Prestador As String) As String
        Dim CNPJ = JaltaRio_Funcoes.Extensoes_String.Somente_Numeros(If(CNPJ_Prestador, ""))
        Dim Notas = _Base.Elements("NFSe").Where(Function(X) X.@CNPJ = CNPJ AndAlso X.@Lote = CStr(Numero_RPS)).ToList()
        If Notas.Count = 0 Then
            Return New XElement(N + "ConsultarLoteRpsResposta", New XElement(N + "ListaMensagemRetorno", New XElement(N + "MensagemRetorno",
                                New XElement(N + "Codigo", "E92"), New XElement(N + "Mensagem", "O lote do RPS " & Numero_RPS & " não foi recebido.")))).ToString()
        End If
        Dim Nfse = Function(X As XElement) New XElement(N + "CompNfse", New XElement(N + "Nfse", New XElement(N + "InfNfse",
            New XElement(N + "Numero", X.@Numero), New XElement(N + "CodigoVerificacao", X.@Codigo),
            New XElement(N + "DataEmissao", CType(X.Attribute("Data"), Date).ToString("yyyy-MM-ddTHH:mm:ss")), New XElement(N + "DeclaracaoPrestacaoServico", X.Elements()))))
        Return New XElement(N + "ConsultarLoteRpsResposta", New XElement(N + "ListaNfse", Notas.Select(Nfse))).ToString()
    End Function

End Class
