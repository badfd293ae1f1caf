Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class NFe_Destinadas_Testes

    <Fact>
    Public Sub Consulta_E_Download_Sem_Comunicacao_Deixam_As_Notas_Como_Estao()
        Dim Anterior = Ambiente.Filial_Atual.Instancia
        Try
            Ambiente.Filial_Atual.Instancia = New Filiais With {.UF = "SP", .CNPJ = "12.345.678/0001-95"}
            Dim Controlador As New Classe_NFe_Destinadas_Notas
            Dim Nota As New NFe_Destinadas_Notas With {.Ordem = 1, .Chave_NFe = "35240312345678000195550010000012341876543210"}
            Controlador.Inicia_Lista_Nao_Editavel({Nota})

            Assert.Contains("SEFAZ", Controlador.Consultar_Sefaz().Result)
            Assert.Same(Nota, Assert.Single(Controlador.Lista.Cast(Of NFe_Destinadas_Notas)()))

            Controlador.Linha = Nota
            Assert.Equal(Controlador.Download_NFe().Result, Controlador.Informacoes_Download)
            Assert.Contains("<chNFe>" & Nota.Chave_NFe & "</chNFe>", Controlador.Download_XML_Envio)
            Assert.True(String.IsNullOrEmpty(Nota.NFe_Zip))
        Finally
            Ambiente.Filial_Atual.Instancia = Anterior
        End Try
    End Sub

    ''' <summary>The NF-e export's "Recebidas" writes the downloaded received notes within its filters, as they came.</summary>
    <Fact>
    Public Sub Exportacao_Das_Recebidas_Grava_As_Notas_Baixadas_Do_Filtro()
        Dim Nota = Function(Numero As Integer, Emissao As String, Emitente As String)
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
        Dim Notas = {Nota(10, "2026-03-05", "11111111000191"), Nota(11, "2026-04-02", "11111111000191"), Nota(12, "2026-03-06", "22222222000191"),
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

End Class
