Imports System.Xml.Linq
Imports S9_Ambiente
Imports S9_Classes

Namespace Global.S9_Fiscal

    ''' <summary>
    ''' The recipient's manifestation of an NF-e addressed to the branch: Gerar_XML builds the event (envEvento, for the
    ''' National Environment, cOrgao 91) of the kind chosen for the current note and keeps it in the event's row.
    ''' </summary>
    Public Class Manifestacao

        ''' <summary>Returns why the event cannot be built, or an empty text when it was.</summary>
        Public Function Gerar_XML(Tela_Pai As Classe_NFe_Destinadas_Notas) As String
            Dim Nota = Tela_Pai.Linha
            If Nota Is Nothing OrElse String.IsNullOrEmpty(Nota.Chave_NFe) Then Return "Selecione uma NF-e."
            Dim Eventos = Tela_Pai.Controlador_Eventos
            If Eventos.Linha Is Nothing Then Eventos.Nova_Linha()
            Dim Filial = Ambiente.Filial_Atual.Instancia
            Dim N As XNamespace = Classe_Movimento_NFe.Namespace_NFe
            Dim Codigo As String = CInt(Eventos.Evento_Manifestacao_Destinatario).ToString()
            Eventos.Linha.Xml_Evento = New XElement(N + "envEvento", New XAttribute("versao", "1.00"),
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
                            New XElement(N + "descEvento", "Ciencia da Operacao"))))).ToString()
            Return ""
        End Function

    End Class

End Namespace
