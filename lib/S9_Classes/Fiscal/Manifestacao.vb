Imports System.Xml.Linq
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Movimento.NFe
Imports S9_Classes

Namespace Global.S9_Fiscal

    ''' <summary>
    ''' The recipient's manifestation of an NF-e addressed to the branch: Gerar_XML builds the event (envEvento, for the
    ''' National Environment, cOrgao 91) of the kind chosen for the current note (an operation not carried out with its
    ''' justification, 15 to 255 characters), signs it with the branch's certificate and keeps it in the event's row.
    ''' </summary>
    Public Class Manifestacao

        ''' <summary>Returns why the event cannot be built, or an empty text when it was.</summary>
        Public Function Gerar_XML(Tela_Pai As Classe_NFe_Destinadas_Notas) As String
            Dim Nota = Tela_Pai.Linha
            If Nota Is Nothing OrElse String.IsNullOrEmpty(Nota.Chave_NFe) Then Return "Selecione uma NF-e."
            Dim Eventos = Tela_Pai.Controlador_Eventos
            ' An event already written is kept: each event sent is its own row.
            If Eventos.Linha Is Nothing OrElse Not Eventos.Linha_Nova Then Eventos.Nova_Linha()
            Dim Filial = Ambiente.Filial_Atual.Instancia
            Dim N As XNamespace = Classe_Movimento_NFe.Namespace_NFe
            Dim Evento = Eventos.Evento_Manifestacao_Destinatario
            Dim Codigo As String = CInt(Evento).ToString()
            Dim Justificativa As String = If(Eventos.Justificativa, "").Trim()
            Dim Nao_Realizada As Boolean = Evento = Tipo_Evento.Operacao_nao_Realizada
            If Nao_Realizada AndAlso (Justificativa.Length < 15 OrElse Justificativa.Length > 255) Then Return "A justificativa deve ter de 15 a 255 caracteres."
            Dim XML = New XDocument(New XElement(N + "envEvento", New XAttribute("versao", "1.00"),
                New XElement(N + "idLote", "1"),
                New XElement(N + "evento", New XAttribute("versao", "1.00"),
                    New XElement(N + "infEvento", New XAttribute("Id", "ID" & Codigo & Nota.Chave_NFe & "01"),
                        New XElement(N + "cOrgao", "91"),
                        New XElement(N + "tpAmb", If(CBool(Filial.NFe_Producao), "1", "2")),
                        New XElement(N + "CNPJ", New String(If(CStr(Filial.CNPJ), "").Where(AddressOf Char.IsDigit).ToArray())),
                        New XElement(N + "chNFe", Nota.Chave_NFe),
                        New XElement(N + "dhEvento", DateTimeOffset.Now.ToString("yyyy-MM-ddTHH:mm:sszzz")),
                        New XElement(N + "tpEvento", Codigo),
                        New XElement(N + "nSeqEvento", "1"),
                        New XElement(N + "verEvento", "1.00"),
                        New XElement(N + "detEvento", New XAttribute("versao", "1.00"),
                            New XElement(N + "descEvento", Classe_NFe_Destinadas_Notas_Eventos.Eventos_Manifestacao(Evento)),
                            If(Nao_Realizada, New XElement(N + "xJust", Justificativa), Nothing))))))
            Try
                Eventos.Linha.Xml_Evento = Classe_Movimento_NFe.Assinar_Filial(XML, "infEvento")
            Catch ex As InvalidOperationException
                Return ex.Message
            End Try
            Return ""
        End Function

    End Class

End Namespace
