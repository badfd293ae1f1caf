Imports System.Xml.Linq
Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The SEFAZ queries of the older received NF-e screen. Manifestacao.Classe_Popular fills the query of the layout named
''' (ConsultaPorEventos: the situation of the note chosen, Item_Selecionado, with its events), sends it and keeps the XML
''' sent and received on the row; the events of the answer are counted, at most Qtd_Documentos_a_Consultar, only the event
''' of that Id (50 digits) and those whose description holds the filter when given.
''' </summary>
Public Class Classe_NFe_Destinadas_Consultas

    Public ReadOnly Property Manifestacao As Consulta_Manifestacao

    Public Sub New(Controlador As Classe_NFe_Destinadas)
        Manifestacao = New Consulta_Manifestacao(Controlador)
    End Sub

    Public Class Consulta_Manifestacao

        Private ReadOnly _Controlador As Classe_NFe_Destinadas

        Public Sub New(Controlador As Classe_NFe_Destinadas)
            _Controlador = Controlador
        End Sub

        Public Async Function Classe_Popular(Identificador_do_Leiaute As String, Qtd_Documentos_a_Consultar As String, Id_Evento_com_50_Digitos As String,
                                             Valor_do_Filtro_de_Descricao_do_Evento As String) As Task(Of Retorno_SEFAZ)
            Dim Retorno As New Retorno_SEFAZ
            Dim Linha = _Controlador.Item_Selecionado
            If Linha Is Nothing OrElse String.IsNullOrEmpty(Linha.Chave_de_Acesso) Then
                Retorno.Mensagens.Add("Selecione uma NF-e.")
                Return Retorno
            End If
            If Identificador_do_Leiaute <> "ConsultaPorEventos" Then
                Retorno.Mensagens.Add("Leiaute de consulta desconhecido: " & Identificador_do_Leiaute & ".")
                Return Retorno
            End If
            Dim UF As String = Classe_Movimento_NFe.UF_Filial()
            Dim Producao As Boolean = Classe_Movimento_NFe.Producao_Filial()
            Dim N As XNamespace = Classe_Movimento_NFe.Namespace_NFe
            Dim Envio = New XElement(N + "consSitNFe", New XAttribute("versao", "4.00"),
                            New XElement(N + "tpAmb", If(Producao, "1", "2")),
                            New XElement(N + "xServ", "CONSULTAR"),
                            New XElement(N + "chNFe", Linha.Chave_de_Acesso)).ToString()
            Dim Resposta As String
            Try
                Dim Chave = Linha.Chave_de_Acesso
                Resposta = Await Task.Run(Function() New Servico_NFe_SEFAZ().Consultar_Situacao(Chave, UF, Producao))
            Catch ex As Servico_NFe_SEFAZ.Sem_Comunicacao
                Retorno.Mensagens.Add(ex.Message)
                Return Retorno
            End Try
            Dim XML = XDocument.Parse(Resposta)
            Dim Valor = Function(Nome As String) XML.Root.Element(N + Nome)?.Value
            Dim Eventos = Eventos_Filtrados(XML, CInt(Val(Qtd_Documentos_a_Consultar)), Id_Evento_com_50_Digitos, Valor_do_Filtro_de_Descricao_do_Evento)
            Dim Status = Valor("cStat") & " - " & Valor("xMotivo") & " (" & Eventos.Count & " evento(s))"
            Dim Autorizacao As DateTimeOffset
            Dim Data_Autorizacao As Date? = Nothing
            If DateTimeOffset.TryParse(XML.Descendants(N + "dhRecbto").Select(Function(E) E.Value).FirstOrDefault(), Autorizacao) Then Data_Autorizacao = Autorizacao.DateTime
            _Controlador.Gravar_Consulta(Linha, Envio, Resposta, Status, Data_Autorizacao)
            Retorno.Mensagens.Add(Status)
            Return Retorno
        End Function

        ''' <summary>The events of the answer (procEventoNFe) of that Id and description (when given), at most Quantidade (0: all).</summary>
        Public Shared Function Eventos_Filtrados(XML As XDocument, Quantidade As Integer, Id_Evento As String, Descricao As String) As List(Of XElement)
            Dim N As XNamespace = Classe_Movimento_NFe.Namespace_NFe
            Dim Eventos = XML.Descendants(N + "procEventoNFe").Where(Function(E)
                              Dim Info = E.Descendants(N + "infEvento").FirstOrDefault()
                              Dim Id = If(Info Is Nothing, "", CStr(Info.Attribute("Id")))
                              Dim Texto = String.Concat(E.Descendants(N + "descEvento").Concat(E.Descendants(N + "xEvento")).Select(Function(D) D.Value))
                              Return (String.IsNullOrEmpty(Id_Evento) OrElse Id.EndsWith(Id_Evento)) AndAlso
                                     (String.IsNullOrEmpty(Descricao) OrElse Texto.IndexOf(Descricao, StringComparison.OrdinalIgnoreCase) >= 0)
                          End Function)
            Return If(Quantidade > 0, Eventos.Take(Quantidade), Eventos).ToList()
        End Function

    End Class

End Class
