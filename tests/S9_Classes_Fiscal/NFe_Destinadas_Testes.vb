Imports System.Xml.Linq
Imports S9_Ambiente.Enumerador.Movimento.NFe
Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class NFe_Destinadas_Testes

    ''' <summary>A note received is listed with its number, series and state from its key and its issuer from the summary.</summary>
    <Fact>
    Public Sub Nota_Recebida_Leva_Numero_Serie_Estado_E_Emitente()
        Dim Nota As New NFe_Destinadas_Notas With {.Chave_NFe = "35240312345678000195550010000012341876543210"}
        Dim Resumo = XDocument.Parse("<resNFe xmlns=""http://www.portalfiscal.inf.br/nfe""><chNFe>" & Nota.Chave_NFe & "</chNFe><CNPJ>12345678000195</CNPJ>" &
                                     "<xNome>FORNECEDOR</xNome><dhEmi>2024-03-05T10:00:00-03:00</dhEmi><tpNF>1</tpNF><vNF>150.25</vNF><cSitNFe>1</cSitNFe></resNFe>")

        Classe_NFe_Destinadas_Notas.Preencher_Emitente(Nota, Resumo)

        Assert.Equal({"1234", "1", "SP", "S"}, {Nota.Numero, Nota.Serie, Nota.Abreviacao_Estado_Terceiro, Nota.Abreviacao_Tipo_NFe})
        Assert.Equal({"12345678000195", "FORNECEDOR"}, {Nota.ID_Terceiro, Nota.Nome_Terceiro})
        Assert.Equal(150.25D, Nota.Valor_Final)
        Assert.Equal(#2024-03-05#, Nota.Data_Emissao_ISTR.Value.Date)
    End Sub

    ''' <summary>
    ''' A note received may be manifested (the received notes screen sends none for Nao_Conhecida_ou_Nao_Realizada or
    ''' Desconhecimento) and, once its awareness is registered, downloaded (only Nao_Conhecida_ou_Nao_Realizada is).
    ''' </summary>
    <Fact>
    Public Sub Nota_Recebida_Pode_Ser_Manifestada_E_Depois_Baixada()
        Dim Codigo = Function(Situacao As Situacao_Manifestacao_Consulta) CInt(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Situacao))
        Dim Sem_Envio = {Codigo(Situacao_Manifestacao_Consulta.Nao_Conhecida_ou_Nao_Realizada), Codigo(Situacao_Manifestacao_Consulta.Desconhecimento)}
        Assert.DoesNotContain(CInt(Classe_NFe_Destinadas_Notas.Sem_Manifestacao), Sem_Envio)
        Dim Ciencia = Classe_NFe_Destinadas_Notas_Eventos.Situacoes_Manifestacao(Tipo_Evento.Manifestacao_Ciencia_da_Operacao)
        Assert.Equal(Codigo(Situacao_Manifestacao_Consulta.Nao_Conhecida_ou_Nao_Realizada), Codigo(Ciencia))
        ' Each manifestation leaves the note in a situation of its own, none the received one.
        Dim Situacoes = Classe_NFe_Destinadas_Notas_Eventos.Eventos_Manifestacao.Keys.Select(Function(E) Codigo(Classe_NFe_Destinadas_Notas_Eventos.Situacoes_Manifestacao(E))).ToList()
        Assert.Equal(4, Situacoes.Distinct().Count())
        Assert.DoesNotContain(CInt(Classe_NFe_Destinadas_Notas.Sem_Manifestacao), Situacoes)
    End Sub

    ''' <summary>
    ''' The older screen's manifestations tab offers the situations of Situacao_Manifestacao_Consulta, the first chosen,
    ''' and lists the notes kept with the code chosen: the received notes' (none yet) comes first.
    ''' </summary>
    <Fact>
    Public Sub Aba_De_Manifestacoes_Oferece_Primeiro_As_Notas_Recebidas()
        Dim Primeira = [Enum].GetValues(GetType(Situacao_Manifestacao_Consulta)).Cast(Of [Enum])().First()
        Assert.Equal(Classe_NFe_Destinadas_Notas.Sem_Manifestacao, CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Primeira)))
    End Sub

    ''' <summary>A received note downloaded (model 55, an exit addressed to 12.345.678/0001-95), as the received NF-e screen keeps it.</summary>
    Friend Shared Function Nota_Baixada(Numero As Integer, Emissao As String, Emitente As String) As NFe_Destinadas_Notas
        Dim Texto = "<nfeProc xmlns=""http://www.portalfiscal.inf.br/nfe""><NFe><infNFe><ide><mod>55</mod><nNF>" & Numero & "</nNF><dhEmi>" & Emissao &
                    "T10:00:00-03:00</dhEmi><tpNF>1</tpNF></ide><emit><CNPJ>" & Emitente & "</CNPJ></emit><dest><CNPJ>12345678000195</CNPJ></dest></infNFe></NFe></nfeProc>"
        Using Saida As New IO.MemoryStream
            Using Zip As New IO.Compression.GZipStream(Saida, IO.Compression.CompressionMode.Compress)
                Dim Bytes = Text.Encoding.UTF8.GetBytes(Texto)
                Zip.Write(Bytes, 0, Bytes.Length)
            End Using
            Return New NFe_Destinadas_Notas With {.Chave_NFe = "CHAVE" & Numero, .Tem_NFe = True, .NFe_Zip = Convert.ToBase64String(Saida.ToArray())}
        End Using
    End Function

    ''' <summary>The NF-e export's "Recebidas" writes the downloaded received notes within its filters, as they came.</summary>
    <Fact>
    Public Sub Exportacao_Das_Recebidas_Grava_As_Notas_Baixadas_Do_Filtro()
        Dim Notas = {Nota_Baixada(10, "2026-03-05", "11111111000191"), Nota_Baixada(11, "2026-04-02", "11111111000191"), Nota_Baixada(12, "2026-03-06", "22222222000191"),
                     New NFe_Destinadas_Notas With {.Chave_NFe = "RESUMO"}}
        Dim Filtro As New Classe_Movimento_NFe_Exportar_XML.Filtro_Exportacao("") With {.Data_Emissao_Inicial = #3/1/2026#, .Data_Emissao_Final = #3/31/2026#}
        Dim Pasta = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())
        IO.Directory.CreateDirectory(Pasta)
        Try
            Assert.Equal(1, Classe_Movimento_NFe_Exportar_XML.Exportar_Recebidas(Notas, Pasta, "55", Filtro, "11.111.111/0001-91", "12.345.678/0001-95"))
            Assert.Contains("<nNF>10</nNF>", IO.File.ReadAllText(IO.Path.Combine(Pasta, "CHAVE10-procNFe.xml")))
            ' Of the entries (tpNF 0), or of the NFC-e, none.
            Filtro.Tipo_Movimento = "E"
            Assert.Equal(0, Classe_Movimento_NFe_Exportar_XML.Exportar_Recebidas(Notas, Pasta, "55", Filtro, "", ""))
            Filtro.Tipo_Movimento = "S"
            Assert.Equal(0, Classe_Movimento_NFe_Exportar_XML.Exportar_Recebidas(Notas, Pasta, "65", Filtro, "", ""))
            Assert.Equal(2, Classe_Movimento_NFe_Exportar_XML.Exportar_Recebidas(Notas, Pasta, "55", Filtro, "", ""))
        Finally
            IO.Directory.Delete(Pasta, True)
        End Try
    End Sub

    ''' <summary>Confirmação after Ciência of one note: the second event is a row of its own, the first left as written.</summary>
    <Fact>
    Public Sub Segunda_Manifestacao_E_Outro_Evento()
        Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Notas As New Classe_NFe_Destinadas_Notas With {.Linha = New NFe_Destinadas_Notas With {.Chave_NFe = New String("3"c, 44)}}
                Dim Ciencia As New NFe_Destinadas_Notas_Eventos With {.Ordem = 1, .Xml_Evento = "<evento/>"}
                Notas.Controlador_Eventos.Linha = Ciencia
                Notas.Controlador_Eventos.Linha_Nova = False
                Notas.Controlador_Eventos.Evento_Manifestacao_Destinatario = Tipo_Evento.Confirmacao_da_Operacao
                Call New S9_Fiscal.Manifestacao().Gerar_XML(Notas)
                Assert.NotSame(Ciencia, Notas.Controlador_Eventos.Linha)
                Assert.Equal("<evento/>", Ciencia.Xml_Evento)
            End Sub)
    End Sub

End Class
