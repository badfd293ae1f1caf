Imports System.Security.Cryptography.Xml
Imports System.Xml.Linq
Imports S9_Ambiente

''' <summary>
''' STAND-IN for the SEFAZ web services of the NF-e and NFC-e (authorisation, status of the service, query of a note,
''' events, number voiding, distribution of the documents addressed to a CNPJ), which are servers of the tax authority
''' and are not part of this program. It does their work from what it is sent: a note is authorised when its XML
''' signature verifies (with the certificate it carries), its access key is the one its fields make and its number was
''' neither authorised nor voided, with a protocol of its own sequence; an event or a voiding is registered when its
''' signature verifies and it agrees with the notes kept. The notes authorised, with their events, and the ranges
''' voided are kept in the file Servico_NFe_SEFAZ.xml beside the program, which the situation query and the
''' distribution read.
''' </summary>
Public Class Servico_NFe_SEFAZ

    ''' <summary>The SEFAZ could not be reached; the note or request was not processed.</summary>
    Public Class Sem_Comunicacao
        Inherits Exception

        Public Sub New(Servico As String, Optional Endereco As String = "")
            MyBase.New("Não foi possível comunicar com o serviço da SEFAZ (" & Servico & If(String.IsNullOrEmpty(Endereco), "", ": " & Endereco) & "). A solicitação não foi processada.")
        End Sub
    End Class

    Private Shared ReadOnly N As XNamespace = Classe_Movimento_NFe.Namespace_NFe
    Private ReadOnly _Arquivo As String = IO.Path.Combine(Ambiente.Sistema.StartUpPath, "Servico_NFe_SEFAZ.xml")
    ''' <summary>The notes authorised (Nota: the note, its protocol and its events) and the ranges voided (Inutilizacao).</summary>
    Private ReadOnly _Base As XElement

    Public Sub New()
        _Base = If(IO.File.Exists(_Arquivo), XElement.Load(_Arquivo), New XElement("SEFAZ", New XAttribute("Protocolo", 0)))
    End Sub

    ''' <summary>The next protocol number: 1, the state, the year and the sequence.</summary>
    Private Function Protocolo(UF As String) As String
        Dim Sequencia As Long = CLng(_Base.@Protocolo) + 1
        _Base.SetAttributeValue("Protocolo", Sequencia)
        Return "1" & Classe_Movimento_NFe.Codigo_UF(UF).ToString("00") & Date.Today.ToString("yy") & Sequencia.ToString("0000000000")
    End Function

    ''' <summary>The time of the answer, under the name given (by default the time received, dhRecbto).</summary>
    Private Shared Function Agora(Optional Nome As String = "dhRecbto") As XElement
        Return New XElement(N + Nome, DateTimeOffset.Now.ToString("yyyy-MM-ddTHH:mm:sszzz"))
    End Function

    ''' <summary>The refusal of a request whose signature does not verify.</summary>
    Private Shared ReadOnly Assinatura_Difere As String() = {"297", "Rejeição: Assinatura difere do calculado"}

    ''' <summary>An answer (versao 4.00): its environment, status and reason, then the content given.</summary>
    Private Shared Function Retorno(Nome As String, Producao As Boolean, cStat As String, xMotivo As String, ParamArray Conteudo() As Object) As XElement
        Return New XElement(N + Nome, New XAttribute("versao", "4.00"), New XElement(N + "tpAmb", If(Producao, "1", "2")),
                            New XElement(N + "cStat", cStat), New XElement(N + "xMotivo", xMotivo), Conteudo)
    End Function

    ''' <summary>
    ''' Whether the element signed (a note, an event, a voiding) carries an XML signature of its first child (infNFe,
    ''' infEvento, infInut) that verifies with the key of the certificate in it.
    ''' </summary>
    Private Shared Function Assinatura_Confere(Assinado As XElement) As Boolean
        Dim Documento As New Xml.XmlDocument With {.PreserveWhitespace = True}
        Documento.LoadXml(Assinado.ToString(SaveOptions.DisableFormatting))
        Dim Assinaturas = Documento.GetElementsByTagName("Signature", SignedXml.XmlDsigNamespaceUrl)
        If Assinaturas.Count <> 1 Then Return False
        Dim Assinatura As New SignedXml(Documento)
        Assinatura.LoadXml(DirectCast(Assinaturas(0), Xml.XmlElement))
        Dim Id As String = "#" & CStr(Assinado.Elements().First().Attribute("Id"))
        Return Assinatura.SignedInfo.References.Cast(Of Reference)().All(Function(R) R.Uri = Id) AndAlso Assinatura.CheckSignature()
    End Function

    ''' <summary>The note authorised of the access key, or Nothing.</summary>
    Private Function Nota(Chave As String) As XElement
        Return _Base.Elements("Nota").FirstOrDefault(Function(X) X.@Chave = Chave)
    End Function

    ''' <summary>Whether a number of the range of the issuer, model and series (their digits as in an access key) was voided.</summary>
    Private Function Inutilizado(Serie As String, Inicial As Integer, Final As Integer) As Boolean
        Return _Base.Elements("Inutilizacao").Any(Function(I) I.@Serie = Serie AndAlso CInt(I.@Inicial) <= Final AndAlso CInt(I.@Final) >= Inicial)
    End Function

    ''' <summary>Sends a signed note (or a batch of them, enviNFe) for authorisation; returns the SEFAZ answer (retEnviNFe).</summary>
    Public Function Autorizar(XML_Lote As String, UF As String, Ambiente_Producao As Boolean) As String
        Dim Lote = XElement.Parse(XML_Lote, LoadOptions.PreserveWhitespace)
        Dim Resposta = Retorno("retEnviNFe", Ambiente_Producao, "104", "Lote processado", New XElement(N + "cUF", Classe_Movimento_NFe.Codigo_UF(UF)), Agora())
        For Each NFe In If(Lote.Name = N + "NFe", {Lote}, Lote.Elements(N + "NFe"))
            Resposta.Add(New XElement(N + "protNFe", New XAttribute("versao", "4.00"), Autorizar_Nota(NFe, UF, Ambiente_Producao)))
        Next
        _Base.Save(_Arquivo)
        Return Resposta.ToString()
    End Function

    ''' <summary>The protocol (infProt) of a note: authorised (100) and kept, or refused with the reason (Recusa_Nota).</summary>
    Private Function Autorizar_Nota(NFe As XElement, UF As String, Producao As Boolean) As XElement
        Dim Chave As String = CStr(NFe.Element(N + "infNFe").Attribute("Id")).Substring(3)
        Dim Protocolo_Nota As New XElement(N + "infProt", New XElement(N + "tpAmb", If(Producao, "1", "2")), New XElement(N + "chNFe", Chave), Agora())
        Dim Recusa = Recusa_Nota(NFe, Chave)
        If Recusa IsNot Nothing Then
            Protocolo_Nota.Add(New XElement(N + "cStat", Recusa(0)), New XElement(N + "xMotivo", Recusa(1)))
            Return Protocolo_Nota
        End If
        Protocolo_Nota.Add(New XElement(N + "nProt", Protocolo(UF)), New XElement(N + "digVal", NFe.Descendants().First(Function(E) E.Name.LocalName = "DigestValue").Value),
                           New XElement(N + "cStat", "100"), New XElement(N + "xMotivo", "Autorizado o uso da NF-e"))
        Dim Destinatario = NFe.Descendants(N + "dest").Elements().FirstOrDefault()
        _Base.Add(New XElement("Nota", New XAttribute("Chave", Chave), New XAttribute("Destinatario", If(Destinatario?.Value, "")), New XAttribute("Situacao", "100"),
                               NFe, New XElement(N + "protNFe", New XAttribute("versao", "4.00"), Protocolo_Nota)))
        Return Protocolo_Nota
    End Function

    ''' <summary>
    ''' Why a note is refused (its cStat and xMotivo), or Nothing: a signature that does not verify, an access key other
    ''' than its fields make (state, year and month of issue, issuer, model, series, number, issuing type, numeric code
    ''' and check digit), a number of the issuer, model and series already authorised or voided.
    ''' </summary>
    Private Function Recusa_Nota(NFe As XElement, Chave As String) As String()
        If Not Assinatura_Confere(NFe) Then Return Assinatura_Difere
        Dim Campo = Function(Grupo As String, Nome As String) If(NFe.Element(N + "infNFe").Element(N + Grupo)?.Element(N + Nome)?.Value, "")
        Dim Inteiro = Function(Nome As String, Formato As String) CInt(Val(Campo("ide", Nome))).ToString(Formato)
        Dim Campos As String = Campo("ide", "cUF") & DateTimeOffset.Parse(Campo("ide", "dhEmi")).ToString("yyMM") & Campo("emit", "CNPJ") & Inteiro("mod", "00") &
                               Inteiro("serie", "000") & Inteiro("nNF", "000000000") & Campo("ide", "tpEmis") & Inteiro("cNF", "00000000")
        If Chave <> Campos & Classe_Movimento_NFe.Digito_Verificador_Chave(Campos) Then
            Return {"502", "Rejeição: Erro na Chave de Acesso - Campo Id não corresponde à concatenação dos campos correspondentes"}
        End If
        ' The issuer, model, series and number are the key's digits 7 to 34.
        Dim Mesma = _Base.Elements("Nota").FirstOrDefault(Function(X) X.@Chave.Substring(6, 28) = Chave.Substring(6, 28))
        If Mesma IsNot Nothing Then Return If(Mesma.@Chave = Chave, {"204", "Rejeição: Duplicidade de NF-e"}, {"539", "Rejeição: Duplicidade de NF-e com diferença na Chave de Acesso"})
        If Inutilizado(Chave.Substring(6, 19), CInt(Chave.Substring(25, 9)), CInt(Chave.Substring(25, 9))) Then Return {"206", "Rejeição: NF-e já está inutilizada na Base de dados da SEFAZ"}
        Return Nothing
    End Function

    ''' <summary>Asks the situation of a note by its access key; returns retConsSitNFe with its protocol and events.</summary>
    Public Function Consultar_Situacao(Chave_Acesso As String, UF As String, Ambiente_Producao As Boolean) As String
        Dim Autorizada = Nota(Chave_Acesso)
        Dim Estado = New XElement(N + "cUF", Classe_Movimento_NFe.Codigo_UF(UF))
        If Autorizada Is Nothing Then Return Retorno("retConsSitNFe", Ambiente_Producao, "217", "Rejeição: NF-e não consta na base de dados da SEFAZ", Estado, Agora()).ToString()
        Return Retorno("retConsSitNFe", Ambiente_Producao, Autorizada.@Situacao, If(Autorizada.@Situacao = "101", "Cancelamento de NF-e homologado", "Autorizado o uso da NF-e"),
                       Estado, Agora(), New XElement(N + "chNFe", Chave_Acesso), Autorizada.Element(N + "protNFe"), Autorizada.Elements(N + "procEventoNFe")).ToString()
    End Function

    ''' <summary>Asks the status of the service of the state; returns retConsStatServ (in operation).</summary>
    Public Function Consultar_Status_Servico(XML_Consulta As String, UF As String, Ambiente_Producao As Boolean, Modelo As String) As String
        Return Retorno("retConsStatServ", Ambiente_Producao, "107", "Serviço em Operação", New XElement(N + "cUF", Classe_Movimento_NFe.Codigo_UF(UF)), Agora(),
                       New XElement(N + "tMed", 1)).ToString()
    End Function

    ''' <summary>Sends the events of a batch (envEvento: cancellation, correction letter, manifestation); returns retEnvEvento.</summary>
    Public Function Enviar_Evento(XML_Evento As String, UF As String, Ambiente_Producao As Boolean) As String
        Dim Lote = XElement.Parse(XML_Evento, LoadOptions.PreserveWhitespace)
        Dim Resposta = Retorno("retEnvEvento", Ambiente_Producao, "128", "Lote de Evento Processado", New XElement(N + "idLote", Lote.Element(N + "idLote")?.Value))
        For Each Evento In Lote.Elements(N + "evento")
            Resposta.Add(New XElement(N + "retEvento", New XAttribute("versao", "1.00"), Registrar_Evento(Evento, UF)))
        Next
        _Base.Save(_Arquivo)
        Return Resposta.ToString()
    End Function

    ''' <summary>
    ''' The answer (infEvento) to an event: registered (135) with its protocol and kept with its note, a cancellation
    ''' making the note cancelled (101); or refused with the reason: a signature that does not verify, a note it did not
    ''' authorise or already cancelled, the same event sent before, a cancellation of another protocol than the note's.
    ''' </summary>
    Private Function Registrar_Evento(Evento As XElement, UF As String) As XElement
        Dim Info = Evento.Element(N + "infEvento")
        Dim Campo = Function(Nome As String) If(Info.Element(N + Nome)?.Value, "")
        Dim Autorizada = Nota(Campo("chNFe"))
        Dim Recusa As String() = Nothing
        If Not Assinatura_Confere(Evento) Then
            Recusa = Assinatura_Difere
        ElseIf Autorizada Is Nothing Then
            Recusa = {"494", "Rejeição: Chave de Acesso inexistente"}
        ElseIf Autorizada.@Situacao = "101" Then
            Recusa = {"218", "Rejeição: NF-e já está cancelada na base de dados da SEFAZ"}
        ElseIf Autorizada.Descendants(N + "infEvento").Any(Function(I) I.Element(N + "tpEvento")?.Value = Campo("tpEvento") AndAlso I.Element(N + "nSeqEvento")?.Value = Campo("nSeqEvento")) Then
            Recusa = {"573", "Rejeição: Duplicidade de evento"}
        ElseIf Campo("tpEvento") = "110111" AndAlso Info.Element(N + "detEvento").Element(N + "nProt")?.Value <> Autorizada.Descendants(N + "nProt").First().Value Then
            Recusa = {"222", "Rejeição: Protocolo de Autorização de Uso difere do cadastrado"}
        End If
        Dim Resposta As New XElement(N + "infEvento", New XElement(N + "tpAmb", Campo("tpAmb")), New XElement(N + "cOrgao", Campo("cOrgao")),
                                     New XElement(N + "cStat", If(Recusa Is Nothing, "135", Recusa(0))),
                                     New XElement(N + "xMotivo", If(Recusa Is Nothing, "Evento registrado e vinculado a NF-e", Recusa(1))),
                                     New XElement(N + "chNFe", Campo("chNFe")), New XElement(N + "tpEvento", Campo("tpEvento")), New XElement(N + "nSeqEvento", Campo("nSeqEvento")),
                                     Agora("dhRegEvento"))
        If Recusa Is Nothing Then
            Resposta.Add(New XElement(N + "nProt", Protocolo(UF)))
            Autorizada.Add(New XElement(N + "procEventoNFe", New XAttribute("versao", "1.00"), Evento, New XElement(N + "retEvento", New XAttribute("versao", "1.00"), Resposta)))
            If Campo("tpEvento") = "110111" Then Autorizada.SetAttributeValue("Situacao", "101")
        End If
        Return Resposta
    End Function

    ''' <summary>
    ''' The documents addressed to the CNPJ asked (distDFeInt): the notes authorised to it after the last NSU given
    ''' (distNSU), or the one of the key given (consChNFe), each with its protocol (procNFe), zipped; returns retDistDFeInt.
    ''' </summary>
    Public Function Distribuicao_DFe(XML_Consulta As String, UF As String, Ambiente_Producao As Boolean) As String
        Dim Pedido = XElement.Parse(XML_Consulta)
        Dim CNPJ As String = Pedido.Element(N + "CNPJ")?.Value
        Dim Chave As String = Pedido.Descendants(N + "chNFe").FirstOrDefault()?.Value
        Dim Ultimo_NSU As Long = CLng(Val(Pedido.Descendants(N + "ultNSU").FirstOrDefault()?.Value))
        ' The NSU of a note is its place among the notes kept.
        Dim Notas = _Base.Elements("Nota").Select(Function(X, I) New With {.NSU = I + 1L, .Nota = X}).
                        Where(Function(D) D.Nota.@Destinatario = CNPJ AndAlso If(Chave Is Nothing, D.NSU > Ultimo_NSU, D.Nota.@Chave = Chave)).ToList()
        Dim Momento = Agora("dhResp")
        Dim Maximo = New XElement(N + "maxNSU", _Base.Elements("Nota").Count().ToString("000000000000000"))
        If Notas.Count = 0 Then Return Retorno("retDistDFeInt", Ambiente_Producao, "137", "Nenhum documento localizado", Momento, New XElement(N + "ultNSU", Ultimo_NSU.ToString("000000000000000")), Maximo).ToString()
        Return Retorno("retDistDFeInt", Ambiente_Producao, "138", "Documento localizado", Momento, New XElement(N + "ultNSU", Notas.Last().NSU.ToString("000000000000000")), Maximo,
                       New XElement(N + "loteDistDFeInt", Notas.Select(Function(D) New XElement(N + "docZip", New XAttribute("NSU", D.NSU.ToString("000000000000000")),
                           New XAttribute("schema", "procNFe_v4.00.xsd"), Compactar(New XElement(N + "nfeProc", New XAttribute("versao", "4.00"), D.Nota.Element(N + "NFe"), D.Nota.Element(N + "protNFe"))))))).ToString()
    End Function

    ''' <summary>The XML zipped (GZip) in Base64, as the distribution sends its documents.</summary>
    Private Shared Function Compactar(XML As XElement) As String
        Dim Bytes = Text.Encoding.UTF8.GetBytes(XML.ToString(SaveOptions.DisableFormatting))
        Using Saida As New IO.MemoryStream
            Using Zip As New IO.Compression.GZipStream(Saida, IO.Compression.CompressionMode.Compress)
                Zip.Write(Bytes, 0, Bytes.Length)
            End Using
            Return Convert.ToBase64String(Saida.ToArray())
        End Using
    End Function

    ''' <summary>
    ''' Asks the voiding of a range of numbers (inutNFe): voided (102) with its protocol and kept, or refused with the
    ''' reason: a signature that does not verify, a number of the range authorised or voided before; returns retInutNFe.
    ''' </summary>
    Public Function Inutilizar(XML_Inutilizacao As String, UF As String, Ambiente_Producao As Boolean) As String
        Dim Pedido = XElement.Parse(XML_Inutilizacao, LoadOptions.PreserveWhitespace)
        Dim Campo = Function(Nome As String) If(Pedido.Element(N + "infInut").Element(N + Nome)?.Value, "")
        Dim Serie As String = Campo("CNPJ") & CInt(Val(Campo("mod"))).ToString("00") & CInt(Val(Campo("serie"))).ToString("000")
        Dim Inicial As Integer = CInt(Val(Campo("nNFIni"))), Final As Integer = CInt(Val(Campo("nNFFin")))
        Dim Usado = _Base.Elements("Nota").Any(Function(X) X.@Chave.Substring(6, 19) = Serie AndAlso CInt(X.@Chave.Substring(25, 9)) >= Inicial AndAlso CInt(X.@Chave.Substring(25, 9)) <= Final)
        Dim Recusa As String() = If(Not Assinatura_Confere(Pedido), Assinatura_Difere,
                                 If(Usado, {"241", "Rejeição: Um número da faixa já foi utilizado"},
                                 If(Inutilizado(Serie, Inicial, Final), {"256", "Rejeição: Uma NF-e da faixa já está inutilizada na Base de dados da SEFAZ"}, Nothing)))
        Dim Resposta As New XElement(N + "infInut", New XElement(N + "tpAmb", If(Ambiente_Producao, "1", "2")),
                                     New XElement(N + "cStat", If(Recusa Is Nothing, "102", Recusa(0))),
                                     New XElement(N + "xMotivo", If(Recusa Is Nothing, "Inutilização de número homologado", Recusa(1))),
                                     {"cUF", "ano", "CNPJ", "mod", "serie", "nNFIni", "nNFFin"}.Select(Function(Nome) New XElement(N + Nome, Campo(Nome))), Agora())
        If Recusa Is Nothing Then
            Dim Numero = Protocolo(UF)
            Resposta.Add(New XElement(N + "nProt", Numero))
            _Base.Add(New XElement("Inutilizacao", New XAttribute("Serie", Serie), New XAttribute("Inicial", Inicial), New XAttribute("Final", Final), New XAttribute("Protocolo", Numero)))
            _Base.Save(_Arquivo)
        End If
        Return New XElement(N + "retInutNFe", New XAttribute("versao", "4.00"), Resposta).ToString()
    End Function

End Class
