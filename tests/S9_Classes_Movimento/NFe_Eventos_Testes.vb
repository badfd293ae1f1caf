Imports System.Xml.Linq
Imports S9_Ambiente.Enumerador.Movimento.NFe
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class NFe_Eventos_Testes

    Private Const Chave As String = "35240112345678000195550010000001231000001234"

    <Fact>
    Public Sub Cancelamento_Pede_Justificativa_De_15_Caracteres_E_O_Protocolo_Da_Nota()
        Dim Evento As New NFe_Eventos With {.Chave_NFe = Chave, .Justificativa = "curta demais", .Protocolo_Evento = ""}
        Dim Erro = Assert.Throws(Of Campo_Incorreto)(Sub() Classe_NFe_Eventos.Validar_Evento(Evento, Tipo_Evento.Cancelamento, "135240000000001"))
        Assert.Equal(Classe_NFe_Eventos.Mensagem_Justificativa_Curta, Erro.Message)
        Evento.Justificativa = "Venda desfeita pelo cliente"
        Assert.Throws(Of InvalidOperationException)(Sub() Classe_NFe_Eventos.Validar_Evento(Evento, Tipo_Evento.Cancelamento, ""))
        Classe_NFe_Eventos.Validar_Evento(Evento, Tipo_Evento.Cancelamento, "135240000000001")
    End Sub

    <Fact>
    Public Sub Evento_Montado_Com_Id_Orgao_Da_UF_E_Detalhe_Do_Tipo()
        Dim N As XNamespace = Classe_Movimento_NFe.Namespace_NFe
        Dim Evento As New NFe_Eventos With {.Chave_NFe = Chave, .Sequencia_Evento = 2, .Texto = "Endereco de entrega correto: Rua B, 10"}
        Dim XML = Classe_NFe_Eventos.Montar_XML_Evento(Evento, Tipo_Evento.Correcao, "SP", "12.345.678/0001-95", False, "", New DateTimeOffset(2024, 1, 5, 10, 0, 0, TimeSpan.FromHours(-3)))
        Dim Info = XML.Descendants(N + "infEvento").Single()
        Assert.Equal("ID110110" & Chave & "02", Info.Attribute("Id").Value)
        Assert.Equal("35", Info.Element(N + "cOrgao").Value)
        Assert.Equal("2", Info.Element(N + "tpAmb").Value)
        Assert.Equal("12345678000195", Info.Element(N + "CNPJ").Value)
        Assert.Equal("2024-01-05T10:00:00-03:00", Info.Element(N + "dhEvento").Value)
        Assert.Equal("Carta de Correcao", Info.Descendants(N + "descEvento").Single().Value)
        Assert.Equal(Classe_NFe_Eventos.Condicao_Uso_Carta_Correcao, Info.Descendants(N + "xCondUso").Single().Value)
    End Sub

    <Fact>
    Public Sub Evento_E_Assinado_E_Guardado_Com_A_Resposta()
        Dim Evento As New NFe_Eventos With {.Chave_NFe = Chave, .Sequencia_Evento = 1, .Justificativa = "Venda desfeita pelo cliente"}
        Dim XML = Classe_NFe_Eventos.Montar_XML_Evento(Evento, Tipo_Evento.Cancelamento, "SP", "12345678000195", False, "135240000000001", DateTimeOffset.Now)
        Dim Assinado = Classe_Movimento_NFe.Assinar_XML(XML, NFe_Testes.Certificado_Teste(), "infEvento").ToString(SaveOptions.DisableFormatting)
        Dim Proc As New Xml.XmlDocument With {.PreserveWhitespace = True}
        Proc.LoadXml(Classe_NFe_Eventos.Montar_procEventoNFe(Assinado, "<retEnvEvento xmlns=""http://www.portalfiscal.inf.br/nfe""><retEvento versao=""1.00""><infEvento>" &
                                                                       "<cStat>135</cStat><nProt>135240000000002</nProt></infEvento></retEvento></retEnvEvento>"))
        Assert.Equal({"evento", "retEvento"}, Proc.DocumentElement.ChildNodes.Cast(Of Xml.XmlNode)().Select(Function(E) E.LocalName))
        Assert.Equal("135240000000002", DirectCast(Proc.DocumentElement.LastChild, Xml.XmlElement).GetElementsByTagName("nProt", Classe_Movimento_NFe.Namespace_NFe)(0).InnerText)
        Dim Assinatura As New Security.Cryptography.Xml.SignedXml(Proc)
        Assinatura.LoadXml(DirectCast(Proc.GetElementsByTagName("Signature", "http://www.w3.org/2000/09/xmldsig#")(0), Xml.XmlElement))
        Assert.Equal("#ID110111" & Chave & "01", DirectCast(Assinatura.SignedInfo.References(0), Security.Cryptography.Xml.Reference).Uri)
        Assert.True(Assinatura.CheckSignature(NFe_Testes.Certificado_Teste(), True))
    End Sub

    <Fact>
    Public Sub Resposta_Do_Evento_Registrado_Com_cStat_135_Ou_136_Do_retEvento()
        Dim Resposta = Function(cStat As String) New Classe_NFe_Eventos.Retorno_Evento("<retEnvEvento xmlns=""http://www.portalfiscal.inf.br/nfe""><cStat>128</cStat><retEvento><infEvento><cStat>" &
                                                                                       cStat & "</cStat><xMotivo>Motivo</xMotivo></infEvento></retEvento></retEnvEvento>")
        Assert.True(Resposta("135").Registrado)
        Assert.True(Resposta("136").Registrado)
        Assert.False(Resposta("573").Registrado)
        Assert.Equal("Motivo", Resposta("135").Valor("xMotivo"))
        Assert.Null(Resposta("135").Valor("nProt"))
        ' The answer is kept as it came and read only when a field is asked.
        Assert.Equal("sem XML", New Classe_NFe_Eventos.Retorno_Evento("sem XML").XML)
    End Sub

End Class
