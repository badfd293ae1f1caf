Imports System.Security.Cryptography.X509Certificates
Imports System.Xml.Linq
Imports S9_Ambiente.Enumerador.Movimento.NFe
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Classes.Classe_Movimento_NFe
Imports Xunit

Public Class NFe_Testes

    ''' <summary>A self-signed test certificate with its private key (password "teste").</summary>
    Friend Shared Function Certificado_Teste() As Security.Cryptography.X509Certificates.X509Certificate2
        Return New Security.Cryptography.X509Certificates.X509Certificate2(Convert.FromBase64String(
                                   "MIIGAQIBAzCCBccGCSqGSIb3DQEHAaCCBbgEggW0MIIFsDCCAq8GCSqGSIb3DQEHBqCCAqAwggKcAgEAMIIClQYJKoZIhvcNAQcBMBwGCiqGSIb3DQEMAQMwDgQIKr3qlgND1Q4CAggA" &
                                   "gIICaOmFdai4FOD+AYqwPw0w9IcIgZM7ymL/X5Ai9ZavIhU/0xq1KO46TGqf/hVmR/QyjdSPEJFAucQtK5m9+fFkmJJnls0UntSsjm+IuN5BC0sGQn6PLjNrssW3gPdQnn0HA9J4p6va" &
                                   "mFVugtQVETVZDBLHGTarGYxILzJjdkOsb0BeipHr+ouNsjLJ66iI15V0Rpk1b4odFryVZDGzBrvzD/8BFQ2RxOzIkSM9JhTUR1truuNBL6/qohe3ItLaRbKuUlmz4NgHEmlTJ2Ptlck3" &
                                   "/esT8rkXl1xWf006ii/u5z6zaPaSuZCDQjEBlsD01FGwcIn7TfqRwxhTVeKJNvS9i2tNBXLcTKYVMlk4ON3ocla7hTPEWR58Q5t16Q38FXnMaT5kIE7J9lZlrkc/T551KPg4RUYQVgcq" &
                                   "fplW5qlSK7AonbMBiuX32LSUDbdNoUHbDADQxstDLPlPkFdl57M2CuoaSBpFsPs1tcQg0M/T5i9eJi1SXJFSQt/BJeRy1YwXTL7vGgOBdJBiT/BVhrzMGFHqHlg8c0eS3ru0JvoMfoQN" &
                                   "gBKIhpv59L4zEFbbj3l+QdlHjCBrppNqdKyJwLacWHq3nKgF2mrzj0d89ll0BSqts/7drvst0KjsTKlPxVTXz1bnI/UVJ3uAo1ngUM5ErkK6hK1GuWoc9KAB8c/IYxse3BKhOJ3w3buq" &
                                   "/okUngBwsEbtMDkgM4JlNqxefRsiWWR7rUqY6RxQcL176bZv63XdVJ9Cw512Sy9cbTunc+go2j//VxyPn/JjyDQUpvYkZee0L7T5R6KdctfrRtMKOAES3hdGqWOW77AwggL5BgkqhkiG" &
                                   "9w0BBwGgggLqBIIC5jCCAuIwggLeBgsqhkiG9w0BDAoBAqCCAqYwggKiMBwGCiqGSIb3DQEMAQMwDgQIL2LbCSHMwDoCAggABIICgKUQPhU0r7sj+Tqh0KXNZ04UvFl2dUwdxfJgdcpC" &
                                   "eSZg+Cg6bwDR7XQoiB5rZVeh6Vuwmw+7KHeDSLoYjwhMHOIB1/+kkdwwk/qWFqcatC7xs/cW+Z43tXRmUBeh+uljRKtVGJIZB9xuSdnpZbw1iSLDYh9nTKLwulDX5mCXdZrPHOo3ocRh" &
                                   "bNOpsBmHjvJ/y/K1mqmzc0xsB4STTNxvQ8k79Lxc9nIEQ6SqG/jNGnw9zsb/WG6A39m5HfkNrJuhLqBnylnkqaVWk1KfhWrS/X6izFXe1R1Z2YowBOR5IYV7B65o07ak//BxflSxZiar" &
                                   "Rbh567TX1CjUdBgHzf346ONqpCP6ttRJ7aB3Gvys/NnEGe33CeKycKktQMkaZ7ivazAy4YY2OwIhkverqprgkmcUsfNSEcOPDDdSqAt5cdOTXXKbTNmNZPmIAMVaPinO5Q5tRDX7LBUD" &
                                   "aXXbG8DKBCExlyz34cAxRGpYo71j4rqmu55iGY/fkjzIELOQvcWFTi/8l2lA+u4u4oNw8lRD7BXL9ln/RXdRAemwDEVxNmgr+GzHLEY18dRXDwXdzz7d8xtmS2CM7Rdbi02LU35NCL3w" &
                                   "NlDb7mmNKY4UloxRGw9rVtZng58Nwze65J9s2t0xH2+6Njw+lFb04C4GjfLUsJleJzkhTDklgWlq4NtaiTwqjqy7RiA52yI/Q1iIw2nPE47ecMxxm41rMqbeum4GkyPMT+DeeQWkjyeN" &
                                   "Y7mu/tK+v9L5qlNmwfD+aq17kKTwGdbr4/VsSw9pvawfBstJuIWEqI1fvRl1DTE8oivLyVeBJ/LyldbC1o4tZEBK8JMXDegkFg+13aFKsslzi3cXAw0xJTAjBgkqhkiG9w0BCRUxFgQU" &
                                   "09SEXy5ci0R33DOcHrG443gxth4wMTAhMAkGBSsOAwIaBQAEFFgywtjrYaJHBwmsni3gAR+UeylZBAgqeeB50kTtIQICCAA="), "teste")
    End Function

    ''' <summary>Runs Acao with the program started from a new folder (its devices' and services' files there), given it; then removes it.</summary>
    Friend Shared Sub Na_Pasta_Do_Programa(Acao As Action(Of String))
        Dim Inicio = S9_Ambiente.Ambiente.Sistema.StartUpPath
        Dim Pasta = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())
        IO.Directory.CreateDirectory(Pasta)
        S9_Ambiente.Ambiente.Sistema.StartUpPath = Pasta
        Try
            Acao(Pasta)
        Finally
            S9_Ambiente.Ambiente.Sistema.StartUpPath = Inicio
            IO.Directory.Delete(Pasta, True)
        End Try
    End Sub

    ''' <summary>
    ''' Runs Acao with the test certificate and its key installed in the store of the user who runs it, as a user installs
    ''' his own (with Mono's certificate manager), and takes the certificate out again.
    ''' </summary>
    Friend Shared Sub Com_Certificado_Instalado(Acao As Action)
        Dim Arquivo = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName() & ".pfx")
        IO.File.WriteAllBytes(Arquivo, Certificado_Teste().Export(X509ContentType.Pfx, "teste"))
        Using Instalacao = Process.Start(New ProcessStartInfo("certmgr", "-add -c -p teste My " & Arquivo) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Instalacao.StandardOutput.ReadToEnd()
            Instalacao.WaitForExit()
        End Using
        Try
            Acao()
        Finally
            IO.File.Delete(Arquivo)
            Using Repositorio As New X509Store(StoreName.My, StoreLocation.CurrentUser)
                Repositorio.Open(OpenFlags.ReadWrite)
                For Each Instalado In Repositorio.Certificates.Find(X509FindType.FindByThumbprint, Certificado_Teste().Thumbprint, False)
                    Repositorio.Remove(Instalado)
                Next
            End Using
        End Try
    End Sub

    ''' <summary>Each item with its NCM.</summary>
    Private Shared ReadOnly Com_NCM As Func(Of View_Movimento_Prod_Serv, Dados_Fiscais_Item) = Function(I) New Dados_Fiscais_Item With {.NCM = "96081000"}

    <Fact>
    Public Sub Chave_De_Acesso_Tem_Digito_Modulo_11()
        ' The example of the NF-e manual.
        Assert.Equal(5, Digito_Verificador_Chave("5206043300991100250655012000000780026730161"))
        Dim Chave = Gerar_Chave_Acesso("SP", New Date(2024, 3, 15), "12.345.678/0001-95", "55", 1, 1234, NFe_Tipo_Emissao.Normal, 87654321)
        Assert.Equal(44, Chave.Length)
        Assert.Equal("3524031234567800019555001000001234187654321", Chave.Substring(0, 43))
        Assert.Equal(Digito_Verificador_Chave(Chave.Substring(0, 43)).ToString(), Chave.Substring(43))
        Assert.Throws(Of ArgumentException)(Function() Gerar_Chave_Acesso("XX", Date.Today, "12345678000195", "55", 1, 1, NFe_Tipo_Emissao.Normal, 1))
    End Sub

    <Fact>
    Public Sub XML_Da_Nota_Soma_Itens_E_Descontos()
        Dim Nota As New View_Movimento_Resumo_NFe With {.Modelo = "55", .Serie = "1", .Numero = 10, .Tipo_Movimento = "S",
                                                        .Data_Emissao = New Date(2024, 5, 2, 10, 0, 0), .Nome_Cli_For = "Cliente"}
        Dim Itens = {New View_Movimento_Prod_Serv With {.Codigo = "A1", .Nome = "Caneta", .Quantidade = 3, .Preco_Unitario = 2.5D},
                     New View_Movimento_Prod_Serv With {.Codigo = "B2", .Nome = "Caderno", .Quantidade = 2, .Preco_Unitario = 10D, .Desconto_Percentual = 10, .Desconto_Valor = 2D}}
        Dim XML = Montar_XML_NFe(Nota, "RJ", "12345678000195", "Loja", "123", New Cli_For With {.CPF = "123.456.789-09"}, Itens,
                                 "Venda", "5102", NFe_Tipo_Emissao.Normal, 1, False, Com_NCM)
        Dim N As XNamespace = Namespace_NFe
        Dim Valor = Function(Nome As String) XML.Descendants(N + Nome).First().Value

        Assert.Equal("NFe" & Nota.Chave_Acesso, XML.Descendants(N + "infNFe").First().Attribute("Id").Value)
        Assert.Equal("33", Valor("cUF"))
        Assert.Equal("2", Valor("tpAmb"))
        Assert.Equal("12345678909", Valor("CPF"))
        Assert.Equal(2, XML.Descendants(N + "det").Count())
        Assert.Equal("27.50", XML.Descendants(N + "ICMSTot").Elements(N + "vProd").First().Value)
        Assert.Equal("2.00", XML.Descendants(N + "ICMSTot").Elements(N + "vDesc").First().Value)
        Assert.Equal("25.50", Valor("vNF"))
        Assert.Equal(25.5D, Nota.Valor_Total)
        Assert.Throws(Of InvalidOperationException)(Function() Montar_XML_NFe(Nota, "RJ", "12345678000195", "Loja", "", Nothing, New View_Movimento_Prod_Serv() {},
                                                                                "Venda", "5102", NFe_Tipo_Emissao.Normal, 1, False))
    End Sub

    <Fact>
    Public Sub XML_Da_Nota_Leva_O_Desconto_Em_Valor_Do_Item()
        ' 7.77 off 25000.00 keeps a percentage of 0.0311 (4 places), which would give 7.78.
        Dim Item As New Movimento_Item_Saida
        Item.Linha_Banco_Dados.Codigo = "A1"
        Item.Quantidade = 1
        Item.Preco_Unitario = 25000D
        Item.Desconto_Valor = 7.77D
        Dim Nota As New View_Movimento_Resumo_NFe With {.Modelo = "55", .Serie = "1", .Numero = 11, .Tipo_Movimento = "S", .Data_Emissao = New Date(2024, 5, 2)}
        Dim XML = Montar_XML_NFe(Nota, "SP", "12345678000195", "Loja", "", Nothing, {Item.Linha_Banco_Dados}, "Venda", "5102", NFe_Tipo_Emissao.Normal, 1, False, Com_NCM)
        Dim N As XNamespace = Namespace_NFe
        Assert.Equal("7.77", XML.Descendants(N + "prod").Elements(N + "vDesc").First().Value)
        Assert.Equal(Item.Preco_Total_Com_Desconto, Nota.Valor_Total)
    End Sub

    ''' <summary>A sale of P1 2 x 10,00 with 2,00 off its total: its CF-e and its note carry the discount on the item, 18,00 as the sale.</summary>
    <Fact>
    Public Sub Desconto_No_Total_Da_Venda_Vai_Ao_Item_Do_CFe_E_Da_Nota()
        Dim Venda As New Movimento With {.Preco_Final_Somado = 18D, .Desconto_Total_Prod = 2D}
        Dim Itens = {New View_Movimento_Prod_Serv With {.Codigo = "P1", .Quantidade = 2, .Preco_Unitario = 10D, .Preco_Total_Com_Desconto = 20D,
                                                        .ICMS_CST_CSOSN = "40", .PIS_COFINS_CST = "49"}}
        Dim CFe = XDocument.Parse(Classe_Movimento_SAT.Montar_XML_CFe(Venda, Itens, Nothing, "", "", "1", "", "", {New KeyValuePair(Of String, Decimal)("01", 18D)}))
        Assert.Equal("2.00", CFe.Descendants("vDesc").Single().Value)
        Dim Nota As New View_Movimento_Resumo_NFe With {.Modelo = "55", .Serie = "1", .Numero = 14, .Tipo_Movimento = "S", .Data_Emissao = New Date(2024, 5, 2)}
        Montar_XML_NFe(Nota, "SP", "12345678000195", "Loja", "", Nothing, Itens, "Venda", "5102", NFe_Tipo_Emissao.Normal, 1, False, Com_NCM,
                       Dados:=New Dados_Nota With {.Movimento = Venda})
        Assert.Equal(18D, Nota.Valor_Total)
    End Sub

    <Fact>
    Public Sub XML_Da_Nota_Da_A_Cada_Item_O_Seu_CFOP()
        Dim Nota As New View_Movimento_Resumo_NFe With {.Modelo = "55", .Serie = "1", .Numero = 12, .Tipo_Movimento = "S", .Data_Emissao = New Date(2024, 5, 2)}
        Dim Itens = {New View_Movimento_Prod_Serv With {.Codigo = "A1", .Quantidade = 1, .Preco_Unitario = 5D, .Codigo_CFOP_Prod_NF = "5102"},
                     New View_Movimento_Prod_Serv With {.Codigo = "B2", .Quantidade = 1, .Preco_Unitario = 8D, .Codigo_CFOP_Prod_NF = "5405"},
                     New View_Movimento_Prod_Serv With {.Codigo = "C3", .Quantidade = 1, .Preco_Unitario = 2D}}
        Dim XML = Montar_XML_NFe(Nota, "SP", "12345678000195", "Loja", "", Nothing, Itens, "Venda", "5102", NFe_Tipo_Emissao.Normal, 1, False, Com_NCM)
        Dim N As XNamespace = Namespace_NFe
        Assert.Equal({"5102", "5405", "5102"}, XML.Descendants(N + "prod").Select(Function(P) P.Element(N + "CFOP").Value))
    End Sub

    <Fact>
    Public Sub XML_Da_Nota_Leva_NCM_Unidade_Impostos_Dos_Itens_E_Seus_Totais()
        Dim Nota As New View_Movimento_Resumo_NFe With {.Modelo = "55", .Serie = "1", .Numero = 13, .Tipo_Movimento = "S", .Data_Emissao = New Date(2024, 5, 2)}
        Dim Item As New View_Movimento_Prod_Serv With {.Codigo = "A1", .Quantidade = 2, .Preco_Unitario = 50D, .Codigo_CFOP_Prod_NF = "5102", .Origem_Mercadoria = 0,
                                                       .ICMS_CST_CSOSN = "00", .ICMS_Normal_Base = 100D, .ICMS_Normal_Percentual = 18D, .ICMS_Normal_Valor = 18D, .IPI_CST = "50"}
        Dim Sem_Imposto As New View_Movimento_Prod_Serv With {.Codigo = "B2", .Quantidade = 1, .Preco_Unitario = 10D, .ICMS_CST_CSOSN = "40"}
        ' The PIS/COFINS CST the item lacks and the rates come from its tax class.
        Dim Classe As New View_Classe_Imposto_Operacao With {.PIS_COFINS_CST = "01", .PIS_Percentual_Norm = 1.65D, .COFINS_Percentual_Norm = 7.6D, .IPI_Percentual = 10D}
        Dim XML = Montar_XML_NFe(Nota, "SP", "12345678000195", "Loja", "", Nothing, {Item, Sem_Imposto}, "Venda", "5102", NFe_Tipo_Emissao.Normal, 1, False,
                                 Function(I) If(I Is Item, New Dados_Fiscais_Item With {.NCM = "61091000", .Unidade = "PC", .Classe_Imposto = Classe}, Com_NCM(I)))
        Dim N As XNamespace = Namespace_NFe
        Dim Det = XML.Descendants(N + "det").First()
        Assert.Equal({"61091000", "PC"}, {Det.Descendants(N + "NCM").First().Value, Det.Descendants(N + "uCom").First().Value})
        Dim ICMS = Det.Descendants(N + "ICMS00").First()
        Assert.Equal({"00", "100.00", "18.00", "18.00"}, {"CST", "vBC", "pICMS", "vICMS"}.Select(Function(C) ICMS.Element(N + C).Value))
        Assert.Equal("10.00", Det.Descendants(N + "IPITrib").Elements(N + "vIPI").First().Value)
        Assert.Equal("1.65", Det.Descendants(N + "PISAliq").Elements(N + "vPIS").First().Value)
        Assert.Equal("7.60", Det.Descendants(N + "COFINSAliq").Elements(N + "vCOFINS").First().Value)
        Assert.Equal("40", XML.Descendants(N + "det").Last().Descendants(N + "ICMS40").Elements(N + "CST").First().Value)
        Dim Total = XML.Descendants(N + "ICMSTot").First()
        Assert.Equal({"100.00", "18.00", "10.00", "1.65", "7.60", "120.00"}, {"vBC", "vICMS", "vIPI", "vPIS", "vCOFINS", "vNF"}.Select(Function(C) Total.Element(N + C).Value))
    End Sub

    <Fact>
    Public Sub XML_Da_Nota_Leva_Emitente_Destinatario_Saida_Contingencia_Frete_E_Pagamentos()
        Dim Nota As New View_Movimento_Resumo_NFe With {.Modelo = "55", .Serie = "1", .Numero = 17, .Tipo_Movimento = "S", .Data_Emissao = New Date(2024, 5, 2, 10, 0, 0)}
        Dim Itens = {New View_Movimento_Prod_Serv With {.Codigo = "A1", .Quantidade = 2, .Preco_Unitario = 10D, .Frete_Valor = 3D, .Despesa_Acessoria = 1.5D},
                     New View_Movimento_Prod_Serv With {.Codigo = "B2", .Quantidade = 1, .Preco_Unitario = 5D, .Frete_Valor = 2D}}
        ' A taxpayer company of another state, whose IE is kept as its RG.
        Dim Cliente As New Cli_For With {.CNPJ = "11.222.333/0001-81", .Fisica_Juridica = "J", .Fisica_Juridica_Tipo = "C", .RG = "110.042.490.114", .Estado = "RJ",
                                         .Endereco = "Rua B", .Bairro = "Centro", .Cidade = "Rio de Janeiro"}
        Dim Dados As New Dados_Nota With {.Emitente = New Filiais With {.Endereco = "Rua A", .Numero = "1", .Bairro = "Sé", .Cidade = "São Paulo", .CEP = "01001-000", .CRT = 1},
                                          .Municipio_Emitente = "3550308", .Municipio_Destinatario = "3304557", .Saida = New Date(2024, 5, 2, 14, 30, 0),
                                          .Contingencia = New NFe_Contingencia With {.Data = New Date(2024, 5, 2, 9, 0, 0), .Justificativa = "SEFAZ fora do ar desde cedo"},
                                          .Pagamentos = {New KeyValuePair(Of String, Decimal)("01", 20D), New KeyValuePair(Of String, Decimal)("03", 11.5D)}.ToList()}
        Dim XML = Montar_XML_NFe(Nota, "SP", "12345678000195", "Loja", "123", Cliente, Itens, "Venda", "6102", NFe_Tipo_Emissao.SVC_AN, 1, False, Com_NCM, "1", "", Dados)
        Dim N As XNamespace = Namespace_NFe
        Dim Valor = Function(Nome As String) XML.Descendants(N + Nome).First().Value
        Dim Nomes = Function(Nome As String) XML.Descendants(N + Nome).First().Elements().Select(Function(E) E.Name.LocalName)

        Assert.Equal({"ide", "emit", "dest", "det", "det", "total", "transp", "pag"}, Nomes("infNFe"))
        Assert.Equal({"2", "3550308", "2024-05-02T14:30", "2024-05-02T09:00", "SEFAZ fora do ar desde cedo"},
                     {Valor("idDest"), Valor("cMunFG"), Valor("dhSaiEnt").Substring(0, 16), Valor("dhCont").Substring(0, 16), Valor("xJust")})
        Assert.Matches("^[0-9]+(\.[0-9]+)+$", Valor("verProc"))
        Assert.Equal({"CNPJ", "xNome", "enderEmit", "IE", "CRT"}, Nomes("emit"))
        Assert.Equal({"Rua A", "3550308", "SP", "01001000", "1"}, {Valor("xLgr"), Valor("cMun"), Valor("UF"), Valor("CEP"), Valor("CRT")})
        Dim Destino = XML.Descendants(N + "enderDest").First()
        Assert.Equal({"S/N", "3304557", "RJ"}, {"nro", "cMun", "UF"}.Select(Function(C) Destino.Element(N + C).Value))
        Assert.Equal({"1", "110042490114"}, {Valor("indIEDest"), XML.Descendants(N + "dest").Elements(N + "IE").First().Value})
        Assert.Equal({"3.00", "1.50"}, {"vFrete", "vOutro"}.Select(Function(C) XML.Descendants(N + "prod").First().Element(N + C).Value))
        Dim Total = XML.Descendants(N + "ICMSTot").First()
        Assert.Equal({"25.00", "5.00", "1.50", "31.50"}, {"vProd", "vFrete", "vOutro", "vNF"}.Select(Function(C) Total.Element(N + C).Value))
        Assert.Equal({"01", "20.00", "03", "11.50"}, XML.Descendants(N + "detPag").Elements().Select(Function(E) E.Value))
        ' An item without NCM is refused, named.
        Dim Erro = Assert.Throws(Of InvalidOperationException)(Function() Montar_XML_NFe(Nota, "SP", "12345678000195", "Loja", "", Nothing, Itens, "Venda", "5102",
                                                                                          NFe_Tipo_Emissao.Normal, 1, False, Function(I) If(I Is Itens(0), Com_NCM(I), Nothing)))
        Assert.Contains("B2", Erro.Message)
    End Sub

    <Fact>
    Public Sub XML_Da_Nota_Ao_Consumidor_Final_IE_Do_Emitente_Em_Digitos_E_Base_Da_ST_Com_Frete()
        Dim Nota As New View_Movimento_Resumo_NFe With {.Modelo = "55", .Serie = "1", .Numero = 19, .Tipo_Movimento = "S", .Data_Emissao = New Date(2024, 5, 2)}
        ' 50.00 with 8% of IPI, 3.00 of freight and 2.00 of accessory expenses shared into it, 40% of MVA.
        Dim Item As New View_Movimento_Prod_Serv With {.Codigo = "A1", .Quantidade = 1, .Preco_Unitario = 50D, .Frete_Valor = 3D, .Despesa_Acessoria = 2D,
                                                       .ICMS_CST_CSOSN = "10", .ICMS_Normal_Base = 55D, .ICMS_Normal_Percentual = 18D, .ICMS_Normal_Valor = 9.9D, .IPI_CST = "50"}
        Dim Classe As New View_Classe_Imposto_Operacao With {.IPI_Percentual = 8D, .ICMS_Calcula_Subst = True, .ICMS_Subst_Percentual_MVA = 40D, .ICMS_Subst_Percentual_ICMS = 18D}
        Dim Montar = Function(Destinatario As Cli_For) Montar_XML_NFe(Nota, "SP", "12345678000195", "Loja", "110.042.490.114", Destinatario, {Item}, "Venda", "5403",
                                                                       NFe_Tipo_Emissao.Normal, 1, False, Function(I) New Dados_Fiscais_Item With {.NCM = "96081000", .Classe_Imposto = Classe})
        Dim N As XNamespace = Namespace_NFe
        ' A person, no taxpayer, buys as a final consumer.
        Dim XML = Montar(New Cli_For With {.CPF = "529.982.247-25", .Fisica_Juridica = "F", .Estado = "SP"})
        Dim Valor = Function(Nome As String) XML.Descendants(N + Nome).First().Value
        Assert.Equal({"9", "1"}, {Valor("indIEDest"), Valor("indFinal")})
        Assert.Equal("110042490114", XML.Descendants(N + "emit").Elements(N + "IE").First().Value)
        Assert.Equal({"82.60", "4.97"}, {Valor("vBCST"), Valor("vICMSST")})
        ' A taxpayer company does not.
        XML = Montar(New Cli_For With {.CNPJ = "11.222.333/0001-81", .Fisica_Juridica = "J", .Fisica_Juridica_Tipo = "C", .RG = "110.042.490.114", .Estado = "SP"})
        Assert.Equal({"1", "0"}, {Valor("indIEDest"), Valor("indFinal")})
    End Sub

    <Fact>
    Public Sub NFCe_Leva_O_QR_Code_Do_Token_Da_Filial()
        Dim Nota As New View_Movimento_Resumo_NFe With {.Modelo = "65", .Serie = "1", .Numero = 18, .Tipo_Movimento = "S", .Data_Emissao = New Date(2024, 5, 2)}
        Dim Dados As New Dados_Nota With {.Emitente = New Filiais With {.NFCe_Id_Token = "000001", .NFCe_Token = "CSC123"}, .Saida = New Date(2024, 5, 2)}
        Dim XML = Montar_XML_NFe(Nota, "SP", "12345678000195", "Loja", "", New Cli_For With {.CPF = "529.982.247-25", .Estado = "RJ", .Fisica_Juridica = "J", .Fisica_Juridica_Tipo = "I"},
                                 {New View_Movimento_Prod_Serv With {.Codigo = "A1", .Quantidade = 1, .Preco_Unitario = 5D}}, "Venda", "5102", NFe_Tipo_Emissao.Normal, 1, True,
                                 Com_NCM, Dados:=Dados)
        Dim N As XNamespace = Namespace_NFe
        Assert.Equal({"infNFe", "infNFeSupl"}, XML.Root.Elements().Select(Function(E) E.Name.LocalName))
        Assert.EndsWith("?p=35240512345678000195650010000000181000000013|2|1|1|0612EC6922A1241ECC063FCC217C8996C9621B50",
                        XML.Descendants(N + "qrCode").First().Value)
        ' Within the state, to a consumer who is not a taxpayer, with no exit date.
        Assert.Equal({"1", "9"}, {XML.Descendants(N + "idDest").First().Value, XML.Descendants(N + "indIEDest").First().Value})
        Assert.Empty(XML.Descendants(N + "dhSaiEnt"))
    End Sub

    <Fact>
    Public Sub Envio_Em_Lote_Lista_Os_Movimentos_Sem_Nota_Antes_Das_Notas()
        Dim Lidas = Consultas_Traduzidas_Testes.Comandos(Sub() Call New Classe_Movimento_NFe(S9_Ambiente.Enumerador.Movimento.Tipo_Movimento.Saida).Executa_Pesquisa_NFe())
        ' The movements of operations that issue notes and have none yet, then the notes.
        Assert.Equal(2, Lidas.Count)
        Assert.Contains("[Permite_Nota] = 1", Lidas(0))
        Assert.Contains("NOT EXISTS", Lidas(0))
        Assert.Contains("FROM [dbo].[View_Movimento_Resumo_NFe]", Lidas(1))
    End Sub

    ''' <summary>
    ''' A note re-sent on the batch screen and authorised: the search after the sending lists it as the sending wrote it
    ''' (protocol, key, XML), which its XML export, e-mail and cancellation ask, not as the screen's first search read it.
    ''' </summary>
    <Fact>
    Public Sub Envio_Em_Lote_Lista_A_Nota_Como_O_Envio_A_Gravou()
        Dim Linhas As New Dictionary(Of String, IEnumerable) From {
            {"View_Movimento_Resumo_NFe", {New View_Movimento_Resumo_NFe With {.Ordem = 5, .Ordem_Movimento = 7, .Modelo = "55", .Tipo_Movimento = "S", .Situacao = "E"}}}}
        Dim Notas As Classe_Movimento_NFe = Nothing
        Consultas_Traduzidas_Testes.Servidor(Sub()
                                                 Notas = New Classe_Movimento_NFe(S9_Ambiente.Enumerador.Movimento.Tipo_Movimento.Saida)
                                                 Notas.Executa_Pesquisa_NFe()
                                                 Linhas("View_Movimento_Resumo_NFe") = {New View_Movimento_Resumo_NFe With {.Ordem = 5, .Ordem_Movimento = 7, .Modelo = "55", .Tipo_Movimento = "S", .Situacao = "A",
                                                                                                 .Protocolo_Autorizacao = "135240000000001", .Chave_Acesso = New String("3"c, 44), .XML_NFe = "<NFe/>"}}
                                                 Notas.Executa_Pesquisa_NFe()
                                             End Sub, Linhas)
        Dim Nota = Assert.Single(Notas.Lista.Cast(Of View_Movimento_Resumo_NFe)())
        Assert.Equal({"A", "135240000000001", New String("3"c, 44), "<NFe/>"}, {Nota.Situacao, Nota.Protocolo_Autorizacao, Nota.Chave_Acesso, Nota.XML_NFe})
    End Sub

    ''' <summary>Enviar on the batch screen on an authorised note refuses it and leaves it authorised (the XML export takes it).</summary>
    <Fact>
    Public Sub Envio_Em_Lote_Recusa_A_Autorizada_Sem_Mudar_A_Nota()
        Dim Autorizada As New View_Movimento_Resumo_NFe With {.Ordem = 5, .Ordem_Movimento = 7, .Sequencia = 7, .Modelo = "55", .Tipo_Movimento = "S", .Situacao = "A", .Protocolo_Autorizacao = "135260000000777"}
        Dim Notas As Classe_Movimento_NFe = Nothing
        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(Sub()
                                                                Notas = New Classe_Movimento_NFe(S9_Ambiente.Enumerador.Movimento.Tipo_Movimento.Saida) With {.Item_Selecionado = Autorizada}
                                                                Notas.Enviar_NFe_Selecionadas(False, Nothing).Wait()
                                                            End Sub, New Dictionary(Of String, IEnumerable) From {{"View_Movimento_Resumo_NFe", {Autorizada}}})
        Assert.Equal("Sequência 7: A NF-e já está autorizada.", Assert.Single(Notas.Lista_Erros))
        Assert.Equal("A", Autorizada.Situacao)
        Assert.DoesNotContain(Servidor.Comandos, Function(C) C.StartsWith("UPDATE"))
    End Sub

    ''' <summary>
    ''' A sale's note that fails before it is generated (the sale has no items) writes its error on no note: not on the note
    ''' of the sale sent before from the same screen, which the controller still holds.
    ''' </summary>
    <Fact>
    Public Sub Erro_Da_Nota_Nao_Vai_Para_A_Nota_Da_Venda_Anterior()
        Dim Anterior As New View_Movimento_Resumo_NFe With {.Ordem = 5, .Ordem_Movimento = 7, .Modelo = "55", .Tipo_Movimento = "S", .Situacao = "X"}
        Dim NFe As Classe_Movimento_NFe = Nothing
        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(Sub()
                                                                Dim Venda As New Classe_Movimento_Saida_Tela_Saida(True)
                                                                Venda.Linha = New Movimento With {.Ordem = 8, .Sequencia = 8}
                                                                Venda.Linha_Nova = False
                                                                NFe = Venda.Controlador_Movimento_NFe
                                                                Assert.True(NFe.Acha1(7, S9_Ambiente.Enumerador.Movimento.Identificacao_Documento.NFe))
                                                                Assert.False(NFe.Enviar_NFe_Movimento(S9_Ambiente.Enumerador.Movimento.Identificacao_Documento.NFe).Result)
                                                            End Sub, New Dictionary(Of String, IEnumerable) From {{"View_Movimento_Resumo_NFe", {Anterior}}})
        Assert.Equal("A movimentação não tem itens.", Assert.Single(NFe.Lista_Erros))
        Assert.Equal("X", NFe.Linha.Situacao)
        Assert.DoesNotContain(Servidor.Comandos, Function(C) C.StartsWith("UPDATE"))
    End Sub

    ''' <summary>
    ''' The consult of a sale's NF-e 2, cancelled (C) and so at the SEFAZ (101): the note stays cancelled, and the consult
    ''' ends (Consulta_WebService_Concluida, which lifts the consult screen's wait) with the answer kept.
    ''' </summary>
    <Fact>
    Public Sub Consulta_Da_Nota_Cancelada_A_Mantem_Cancelada_E_Termina()
        Na_Pasta_Do_Programa(
            Sub(Pasta)
                Dim Chave = New String("3"c, 44)
                IO.File.WriteAllText(IO.Path.Combine(Pasta, "Servico_NFe_SEFAZ.xml"), "<SEFAZ Protocolo=""1""><Nota Chave=""" & Chave & """ Situacao=""101""/></SEFAZ>")
                Dim Cancelada As New View_Movimento_Resumo_NFe With {.Ordem = 5, .Ordem_Movimento = 7, .Modelo = "55", .Chave_Acesso = Chave, .Situacao = "C", .XML_Cancelamento = "<procEventoNFe/>"}
                Dim Concluidas As Integer
                Consultas_Traduzidas_Testes.Servidor(
                    Sub()
                        S9_Ambiente.Ambiente.Filial_Atual.Instancia = New Filiais With {.Ordem = 3, .UF = "SP"}
                        Dim Venda As New Classe_Movimento_Saida_Tela_Saida(True) With {.Linha = New Movimento With {.Ordem = 7}}
                        Dim NFe = Venda.Controlador_Movimento_NFe
                        AddHandler NFe.Consulta_WebService_Concluida, Sub() Concluidas += 1
                        NFe.Consultar_Recibo_Autorizacao(S9_Ambiente.Enumerador.Movimento.Identificacao_Documento.NFe)
                        Assert.Equal({"101", "C", "<procEventoNFe/>"}, {CStr(NFe.RetconsSitNFe.cStat), NFe.Linha.Situacao, NFe.Linha.XML_Cancelamento})
                    End Sub, New Dictionary(Of String, IEnumerable) From {{"View_Movimento_Resumo_NFe", {Cancelada}}})
                Assert.Equal(1, Concluidas)
            End Sub)
    End Sub

    ''' <summary>P1 (exit tax class 1, entry class 3), P2 (exit class 2) and S1, a service with no class.</summary>
    Private Shared ReadOnly Produtos As Prod_Serv() = {New Prod_Serv With {.Ordem = 1, .Codigo = "P1", .Ordem_Classe_Imposto_Saida = 1, .Ordem_Classe_Imposto_Entrada = 3, .Ordem_NCM = 1},
                                                      New Prod_Serv With {.Ordem = 2, .Codigo = "P2", .Ordem_Classe_Imposto_Saida = 2, .Ordem_NCM = 1},
                                                      New Prod_Serv With {.Ordem = 9, .Codigo = "S1", .Nome = "Conserto", .Tipo = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Tipos_Prod_Serv.Servico))}}
    ''' <summary>The classes' operations in SP: 001 gives P1 5102 (ICMS 00 at 18 %) and P2 5405; 003 gives P1 1202.</summary>
    Private Shared ReadOnly Classes As View_Classe_Imposto_Operacao() = {
        New View_Classe_Imposto_Operacao With {.Ordem_Classe_Imposto = 1, .Ordem_Operacao = 1, .Estados = "SP", .Ordem_CFOP_Prod_NF = 11, .ICMS_CST_CSOSN = "00", .ICMS_Calcula_Norm = 1, .ICMS_Percentual_Norm = 18D},
        New View_Classe_Imposto_Operacao With {.Ordem_Classe_Imposto = 2, .Ordem_Operacao = 1, .Estados = "SP", .Ordem_CFOP_Prod_NF = 12},
        New View_Classe_Imposto_Operacao With {.Ordem_Classe_Imposto = 3, .Ordem_Operacao = 3, .Estados = "SP", .Ordem_CFOP_Prod_NF = 14}}
    ''' <summary>The operations 001 sale (its own CFOP 5101), 005 quote and 003 return of sale.</summary>
    Private Shared ReadOnly Operacoes As Operacoes() = {New Operacoes With {.Ordem = 1, .Nome = "Venda de mercadoria", .Tipo = "VND", .Entrada_Saida = "S", .Ordem_CFOP_Prod_NF = 13},
                                                        New Operacoes With {.Ordem = 5, .Nome = "Orçamento", .Entrada_Saida = "S"},
                                                        New Operacoes With {.Ordem = 3, .Nome = "Devolução de venda", .Entrada_Saida = "E"}}

    ''' <summary>The rows the server holds for a sale: operation 001, C1 (SP), the NCM and the CFOPs.</summary>
    Friend Shared Function Cadastros_Venda() As Dictionary(Of String, IEnumerable)
        Return New Dictionary(Of String, IEnumerable) From {
            {"Operacoes", {Operacoes(0)}}, {"Cli_For", {New Cli_For With {.Ordem = 5, .Estado = "SP"}}}, {"NCM", {New NCM With {.Ordem = 1, .Codigo = "96081000"}}},
            {"CFOP", {New CFOP With {.Ordem = 11, .Codigo = "5102"}, New CFOP With {.Ordem = 12, .Codigo = "5405"}, New CFOP With {.Ordem = 13, .Codigo = "5101"}, New CFOP With {.Ordem = 14, .Codigo = "1202"}}}}
    End Function

    ''' <summary>A new sale of operation 001 to C1 (SP), in the branch of SP, as the sale screen starts it.</summary>
    Friend Shared Function Venda_A_C1() As Classe_Movimento_Saida_Tela_Saida
        S9_Ambiente.Ambiente.Filial_Atual.Instancia = New Filiais With {.Ordem = 3, .UF = "SP", .CNPJ = "12345678000195"}
        Dim Venda As New Classe_Movimento_Saida_Tela_Saida
        Venda.Nova_Linha()
        Venda.Controlador_Operacoes.Acha1_Movimento_Ordem(1)
        Venda.Inicia_Cli_For(5)
        Return Venda
    End Function

    ''' <summary>
    ''' Types the product I (given CFOP_NF, when not Nothing), one unit or Quantidade at Preco_Unitario, as the item header does;
    ''' the server answers with all its rows: it holds the product and its class's operation for the sale's operation, if any.
    ''' </summary>
    Friend Shared Sub Digitar(Venda As Classe_Movimento_Saida_Tela_Saida, I As Integer, Linhas As Dictionary(Of String, IEnumerable), Optional CFOP_NF As String = Nothing,
                              Optional Quantidade As Decimal = 1D, Optional Preco_Unitario As Decimal = 0D)
        Linhas("Prod_Serv") = {Produtos(I)}
        Linhas("View_Classe_Imposto_Operacao") = Classes.Where(Function(C) C.Ordem_Classe_Imposto = Produtos(I).Ordem_Classe_Imposto_Saida AndAlso C.Ordem_Operacao = Venda.Controlador_Operacoes.Linha.Ordem).ToList()
        Venda.Controlador_Itens.Nova_Linha()
        Assert.True(Venda.Controlador_Itens.Linha.Acha_Produto(Produtos(I).Codigo))
        Venda.Controlador_Itens.Linha.Quantidade = Quantidade
        Venda.Controlador_Itens.Linha.Preco_Unitario = Preco_Unitario
        If CFOP_NF IsNot Nothing Then Venda.Controlador_Itens.Linha.Linha_Banco_Dados.CFOP_NF = CFOP_NF
        Venda.Adiciona_Prod_Serv(True)
    End Sub

    ''' <summary>
    ''' A sale of P1 (exit tax class 1: operation 001 in SP, CFOP 5102) and P2 (class 2: 5405) to C1 in SP, typed and saved
    ''' as the sale screen does: each item is written with its class's CFOP by its key, one given a CFOP before keeps it
    ''' (5949), and the NF-e names each item's CFOP from its key, so it is built up to its signing (no certificate here).
    ''' </summary>
    <Fact>
    Public Sub Itens_Da_Venda_Levam_A_Nota_O_CFOP_Da_Classe_De_Imposto()
        Dim Linhas = Cadastros_Venda()
        Dim Itens As List(Of View_Movimento_Prod_Serv) = Nothing
        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Venda = Venda_A_C1()
                For Each I In {0, 1, 0}
                    Digitar(Venda, I, Linhas, If(Venda.Controlador_Itens.Lista.Count = 2, "5949", Nothing))
                Next
                Venda.Gravar()
                Linhas("Prod_Serv") = Produtos
                Linhas("View_Classe_Imposto_Operacao") = Classes
                Assert.Contains("certificado", Assert.Throws(Of InvalidOperationException)(Sub() Venda.Controlador_Movimento_NFe.Gerar_NFe_Movimento(S9_Ambiente.Enumerador.Movimento.Identificacao_Documento.NFe)).Message)
                Itens = Venda.Controlador_Itens.Lista.Select(Function(I) I.Linha_Banco_Dados).ToList()
            End Sub, Linhas)
        Assert.Equal({11, 12, 0}, Servidor.Valores.Where(Function(V) V.ContainsKey("Ordem_CFOP_Prod_NF")).Select(Function(V) CInt(V("Ordem_CFOP_Prod_NF"))))
        Assert.Equal({"5102", "5405", "5949"}, Itens.Select(Function(I) I.CFOP_NF))
    End Sub

    ''' <summary>
    ''' P1 typed on a sale to C1, 2 x 10,00: its ICMS (00 at 18 %) has base 20,00 and value 3,60 in the item saved and in the
    ''' NF-e built from the sale's items, in the item's ICMS00 and the note's totals.
    ''' </summary>
    <Fact>
    Public Sub Item_Digitado_Leva_A_Base_E_O_Valor_Do_ICMS_A_Nota()
        Dim Linhas = Cadastros_Venda()
        Dim Itens As List(Of View_Movimento_Prod_Serv) = Nothing
        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Venda = Venda_A_C1()
                Digitar(Venda, 0, Linhas, Quantidade:=2D, Preco_Unitario:=10D)
                Venda.Gravar()
                Itens = Venda.Controlador_Itens.Lista.Select(Function(I) I.Linha_Banco_Dados).ToList()
            End Sub, Linhas)
        Dim Gravado = Servidor.Valores.Single(Function(V) V.ContainsKey("ICMS_Normal_Base"))
        Assert.Equal({20D, 3.6D}, {CDec(Gravado("ICMS_Normal_Base")), CDec(Gravado("ICMS_Normal_Valor"))})
        Dim Nota As New View_Movimento_Resumo_NFe With {.Modelo = "55", .Serie = "1", .Numero = 16, .Tipo_Movimento = "S", .Data_Emissao = New Date(2026, 12, 1)}
        Dim XML = Montar_XML_NFe(Nota, "SP", "12345678000195", "Loja", "", Nothing, Itens, "Venda", "5102", NFe_Tipo_Emissao.Normal, 1, False, Com_NCM)
        Dim N As XNamespace = Namespace_NFe
        For Each Grupo In {XML.Descendants(N + "ICMS00").Single(), XML.Descendants(N + "ICMSTot").Single()}
            Assert.Equal({"20.00", "3.60"}, {Grupo.Element(N + "vBC").Value, Grupo.Element(N + "vICMS").Value})
        Next
    End Sub

    ''' <summary>
    ''' P1 typed on a sale to C1, 2 x 10,00, with the sale's freight of 10,00: its quantity edited to 3 (Edita_Prod_Serv, as
    ''' the item header ends an edit) gives the item its ICMS again, on its new total and its share of the freight: 40,00 and 7,20;
    ''' the item carries that freight (the note's vFrete).
    ''' </summary>
    <Fact>
    Public Sub Item_Editado_Tem_A_Base_E_O_Valor_Do_ICMS_Refeitos()
        Dim Linhas = Cadastros_Venda()
        Dim Item As Movimento_Item = Nothing
        Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Venda = Venda_A_C1()
                Venda.Linha.Frete_Valor_Somado = 10D
                Digitar(Venda, 0, Linhas, Quantidade:=2D, Preco_Unitario:=10D)
                Item = Venda.Controlador_Itens.Lista.Single()
                Item.Quantidade = 3D
                Venda.Edita_Prod_Serv(Item)
            End Sub, Linhas)
        Assert.Equal({40D, 7.2D, 10D}, {Item.Linha_Banco_Dados.ICMS_Normal_Base, Item.Linha_Banco_Dados.ICMS_Normal_Valor, Item.Linha_Banco_Dados.Frete_Valor})
    End Sub

    ''' <summary>
    ''' P3 (origin 2, exit class 4) typed 2 x 50,00 on one sale controller for C1 (SP: 00 at 18 %, PIS 1,65 %, COFINS 7,6 %), C2
    ''' (RJ: 20 at 12 %, base reduced by 30 %) and C3 (MG: a class that does not calculate the ICMS): the items take the product's
    ''' origin and an ICMS of 18,00 on 100,00, of 8,40 on 70,00 and none; the notes show it with pRedBC 30 in RJ, PIS 1,65 and COFINS 7,60.
    ''' </summary>
    <Fact>
    Public Sub Venda_Leva_A_Reducao_E_O_Calculo_Da_Classe_E_A_Origem_Do_Produto()
        Dim Estados = {(Ordem:=5, UF:="SP", CST:="00", Calcula:=1D, Percentual:=18D, Reducao:=0D), (Ordem:=6, UF:="RJ", CST:="20", Calcula:=1D, Percentual:=12D, Reducao:=30D), (Ordem:=7, UF:="MG", CST:="00", Calcula:=0D, Percentual:=18D, Reducao:=0D)}
        Dim Classes = Estados.Select(Function(E) New View_Classe_Imposto_Operacao With {.Ordem_Classe_Imposto = 4, .Ordem_Operacao = 1, .Estados = E.UF, .Ordem_CFOP_Prod_NF = 11,
            .ICMS_CST_CSOSN = E.CST, .ICMS_Calcula_Norm = E.Calcula, .ICMS_Percentual_Norm = E.Percentual, .ICMS_Norm_Percentual_Base_Reduzida = E.Reducao,
            .PIS_COFINS_CST = "01", .PIS_Percentual_Norm = 1.65D, .COFINS_Percentual_Norm = 7.6D}).ToList()
        Dim Linhas = Cadastros_Venda()
        Linhas("Prod_Serv") = {New Prod_Serv With {.Ordem = 3, .Codigo = "P3", .Origem = 2, .Ordem_Classe_Imposto_Saida = 4}}
        Linhas("View_Classe_Imposto_Operacao") = Classes
        Dim Itens As New List(Of View_Movimento_Prod_Serv)
        Consultas_Traduzidas_Testes.Servidor(
            Sub()
                S9_Ambiente.Ambiente.Filial_Atual.Instancia = New Filiais With {.Ordem = 3, .UF = "SP"}
                Dim Venda As New Classe_Movimento_Saida_Tela_Saida
                For Each E In Estados
                    Linhas("Cli_For") = {New Cli_For With {.Ordem = E.Ordem, .Estado = E.UF}}
                    Venda.Nova_Linha()
                    Venda.Controlador_Operacoes.Acha1_Movimento_Ordem(1)
                    Venda.Inicia_Cli_For(E.Ordem)
                    Venda.Controlador_Itens.Nova_Linha()
                    Assert.True(Venda.Controlador_Itens.Linha.Acha_Produto("P3"))
                    Venda.Controlador_Itens.Linha.Quantidade = 2D
                    Venda.Controlador_Itens.Linha.Preco_Unitario = 50D
                    Venda.Adiciona_Prod_Serv(True)
                    Itens.Add(Venda.Controlador_Itens.Lista.Single().Linha_Banco_Dados)
                Next
            End Sub, Linhas)
        Assert.Equal({2, 2, 2}, Itens.Select(Function(I) I.Origem_Mercadoria))
        Assert.Equal({100D, 18D, 18D, 70D, 12D, 8.4D, 0D, 0D, 0D}, Itens.SelectMany(Function(I) {I.ICMS_Normal_Base, I.ICMS_Normal_Percentual, I.ICMS_Normal_Valor}))
        Dim N As XNamespace = Namespace_NFe
        Dim Notas = Enumerable.Range(0, 2).Select(Function(I) Montar_XML_NFe(New View_Movimento_Resumo_NFe With {.Modelo = "55", .Serie = "1", .Numero = 20 + I, .Tipo_Movimento = "S", .Data_Emissao = New Date(2026, 12, 1)},
            "SP", "12345678000195", "Loja", "", Nothing, {Itens(I)}, "Venda", "5102", NFe_Tipo_Emissao.Normal, 1, False, Function(Item) New Dados_Fiscais_Item With {.NCM = "96081000", .Classe_Imposto = Classes(I)})).ToList()
        Assert.Equal({"1.65", "7.60"}, {"vPIS", "vCOFINS"}.Select(Function(V) Notas(0).Descendants(N + V).First().Value))
        Dim ICMS20 = Notas(1).Descendants(N + "ICMS20").Single()
        Assert.Equal({"2", "30.00", "70.00", "8.40"}, {"orig", "pRedBC", "vBC", "vICMS"}.Select(Function(V) ICMS20.Element(N + V).Value))
        Dim CFe = XDocument.Parse(Classe_Movimento_SAT.Montar_XML_CFe(New Movimento, {Itens(1)}, Function(Item) New Dados_Fiscais_Item With {.NCM = "96081000", .Classe_Imposto = Classes(1)},
                                                                 "", "", "1", "", "", {New KeyValuePair(Of String, Decimal)("01", 100D)}))
        Assert.Equal("8.40", CFe.Descendants("pICMS").First().Value)
    End Sub

    ''' <summary>
    ''' A sale to RJ (CST 20, 12 %, base reduced by 30 %) of P3 2 x 50,00 with 10,00 off its products' total, as the discount
    ''' screen gives it: the item's ICMS base and the note's vBC are 90,00 reduced, 63,00, beside the note's vDesc 10,00; read again
    ''' and given 20,00 off, 80,00 reduced.
    ''' </summary>
    <Fact>
    Public Sub Desconto_No_Total_Sai_Da_Base_Do_ICMS_Do_Item_E_Da_Nota()
        Dim Classe As New View_Classe_Imposto_Operacao With {.Ordem_Classe_Imposto = 4, .Ordem_Operacao = 1, .Estados = "RJ", .Ordem_CFOP_Prod_NF = 11,
            .ICMS_CST_CSOSN = "20", .ICMS_Calcula_Norm = 1D, .ICMS_Percentual_Norm = 12D, .ICMS_Norm_Percentual_Base_Reduzida = 30D, .PIS_COFINS_CST = "01"}
        Dim Linhas = Cadastros_Venda()
        Linhas("Prod_Serv") = {New Prod_Serv With {.Ordem = 3, .Codigo = "P3", .Ordem_Classe_Imposto_Saida = 4}}
        Linhas("View_Classe_Imposto_Operacao") = {Classe}
        Linhas("Cli_For") = {New Cli_For With {.Ordem = 6, .Estado = "RJ"}}
        Dim Venda As Classe_Movimento_Saida_Tela_Saida = Nothing
        Consultas_Traduzidas_Testes.Servidor(
            Sub()
                S9_Ambiente.Ambiente.Filial_Atual.Instancia = New Filiais With {.Ordem = 3, .UF = "SP"}
                Venda = New Classe_Movimento_Saida_Tela_Saida
                Venda.Nova_Linha()
                Venda.Controlador_Operacoes.Acha1_Movimento_Ordem(1)
                Venda.Inicia_Cli_For(6)
                Venda.Controlador_Itens.Nova_Linha()
                Assert.True(Venda.Controlador_Itens.Linha.Acha_Produto("P3"))
                Venda.Controlador_Itens.Linha.Quantidade = 2D
                Venda.Controlador_Itens.Linha.Preco_Unitario = 50D
                Venda.Adiciona_Prod_Serv(True)
                Venda.Descontos_Sobre_Itens.Rateia_Descontos_Acrescimos_Valor_Com_Novo_Documento(
                    New Classe_Novos_Descontos_Acrescimos_Movimento(False) With {.Preco_Total_Prod_Original = 100D, .Novo_Desc_Acr_Valor_Prod = 10D})
                Venda.Aplica_Desconto()
            End Sub, Linhas)
        Dim Item = Venda.Controlador_Itens.Lista.Single().Linha_Banco_Dados
        Assert.Equal({63D, 7.56D}, {Item.ICMS_Normal_Base, Item.ICMS_Normal_Valor})
        Dim N As XNamespace = Namespace_NFe
        Dim Nota = Montar_XML_NFe(New View_Movimento_Resumo_NFe With {.Modelo = "55", .Serie = "1", .Numero = 30, .Tipo_Movimento = "S", .Data_Emissao = New Date(2026, 12, 1)},
            "SP", "12345678000195", "Loja", "", Nothing, {Item}, "Venda", "5102", NFe_Tipo_Emissao.Normal, 1, False,
            Function(I) New Dados_Fiscais_Item With {.NCM = "96081000", .Classe_Imposto = Classe}, Dados:=New Dados_Nota With {.Movimento = Venda.Linha})
        Assert.Equal({"10.00", "63.00"}, {Nota.Descendants(N + "vDesc").First().Value, Nota.Descendants(N + "ICMS20").Single().Element(N + "vBC").Value})
        ' Read again (the checkout's sale), 20,00 off: the base keeps the class's reduction, 80,00 reduced.
        Linhas("View_Movimento_Prod_Serv") = {Item}
        Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Venda.Controlador_Itens.Pesquisar()
                Venda.Descontos_Sobre_Itens.Rateia_Descontos_Acrescimos_Valor_Com_Novo_Documento(
                    New Classe_Novos_Descontos_Acrescimos_Movimento(False) With {.Preco_Total_Prod_Original = 100D, .Novo_Desc_Acr_Valor_Prod = 20D})
                Venda.Aplica_Desconto()
            End Sub, Linhas)
        Assert.Equal(56D, Venda.Controlador_Itens.Lista.Single().Linha_Banco_Dados.ICMS_Normal_Base)
    End Sub

    ''' <summary>
    ''' A sale under "Lançar desconto na diferença" of P1 2 x 28,00 at its promotion and P3 30,00 (ICMS 00 at 18 %), given 10 % over the
    ''' products as the discount screen gives it (P1 left out of its base: 3,00) and then 8,00 over the whole sale: P1's ICMS base
    ''' stays 56,00 and P3's is 27,00, then 22,00, and the NF-e and the CF-e give P3 the whole discount and P1 none.
    ''' </summary>
    <Fact>
    Public Sub Desconto_Na_Diferenca_Cai_So_Nos_Itens_Fora_Da_Promocao()
        Dim Classe As New View_Classe_Imposto_Operacao With {.Ordem_Classe_Imposto = 1, .Ordem_Operacao = 1, .Estados = "SP", .Ordem_CFOP_Prod_NF = 11,
            .ICMS_CST_CSOSN = "00", .ICMS_Calcula_Norm = 1D, .ICMS_Percentual_Norm = 18D, .PIS_COFINS_CST = "01"}
        Dim Linhas = Cadastros_Venda()
        Linhas("View_Classe_Imposto_Operacao") = {Classe}
        Dim N As XNamespace = Namespace_NFe
        Dim Resultados As New List(Of String)
        Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Venda = Venda_A_C1()
                Venda.Configuracoes_Movimento.DESCONTO_PRECOS_PROMOCIONAIS = S9_Ambiente.Enumerador.Movimento.Desconto_Precos_Promocionais.Lancar_Desconto_Na_Diferenca
                Venda.Controlador_Itens.Inicializa_Padroes_Linha(1)
                For Each Codigo In {"P1", "P3"}
                    ' P1 (1) of 40,00 on table 1 runs a 28,00 promotion in the branch; P3 (3) costs 30,00.
                    Linhas("Prod_Serv") = {New Prod_Serv With {.Ordem = If(Codigo = "P1", 1, 3), .Codigo = Codigo, .Ordem_Classe_Imposto_Saida = 1}}
                    Linhas("Prod_Serv_Precos") = {New Prod_Serv_Precos With {.Ordem_Prod_Serv = If(Codigo = "P1", 1, 3), .Ordem_Tabela_Preco = 1, .Preco = If(Codigo = "P1", 40D, 30D)}}
                    Linhas("Prod_Serv_Promocao") = If(Codigo = "P1", {New Prod_Serv_Promocao With {.Ordem_Prod_Serv = 1, .Ordem_Tabela_Preco = 1, .Ordem_Filial = 3, .Preco = 28D}}, {})
                    Venda.Controlador_Itens.Nova_Linha()
                    Assert.True(Venda.Controlador_Itens.Linha.Acha_Produto(Codigo))
                    Venda.Controlador_Itens.Linha.Quantidade = If(Codigo = "P1", 2D, 1D)
                    Venda.Adiciona_Prod_Serv(True)
                Next
                For Each Novo In {New Classe_Novos_Descontos_Acrescimos_Movimento(False) With {.Preco_Total_Prod_Original = 30D, .Preco_Total_Prod_Desconsiderado = 56D, .Preco_Total_Geral_Desconsiderado = 56D, .Novo_Desc_Acr_Valor_Prod = 3D},
                                  New Classe_Novos_Descontos_Acrescimos_Movimento(False) With {.Preco_Total_Geral_Original = 30D, .Preco_Total_Prod_Desconsiderado = 56D, .Preco_Total_Geral_Desconsiderado = 56D, .Novo_Desc_Acr_Valor_Geral = 8D}}
                    Venda.Descontos_Sobre_Itens.Rateia_Descontos_Acrescimos_Valor_Com_Novo_Documento(Novo)
                    Venda.Aplica_Desconto()
                    Dim Itens = Venda.Controlador_Itens.Lista.Select(Function(I) I.Linha_Banco_Dados).ToList()
                    Dim Dados_Item = Function(I As View_Movimento_Prod_Serv) New Dados_Fiscais_Item With {.NCM = "96081000", .Classe_Imposto = Classe}
                    Dim Nota = Montar_XML_NFe(New View_Movimento_Resumo_NFe With {.Modelo = "55", .Serie = "1", .Numero = 40, .Tipo_Movimento = "S", .Data_Emissao = New Date(2026, 12, 1)},
                        "SP", "12345678000195", "Loja", "", Nothing, Itens, "Venda", "5102", NFe_Tipo_Emissao.Normal, 1, False, Dados_Item, Dados:=New Dados_Nota With {.Movimento = Venda.Linha})
                    Dim CFe = XDocument.Parse(Classe_Movimento_SAT.Montar_XML_CFe(Venda.Linha, Itens, Dados_Item, "", "", "1", "", "", {New KeyValuePair(Of String, Decimal)("01", 78D)}))
                    Resultados.Add(String.Join(" ", Itens.Select(Function(I) I.ICMS_Normal_Base.ToString("0.00", Globalization.CultureInfo.InvariantCulture)).
                        Concat(Nota.Descendants(N + "prod").Select(Function(P) If(P.Element(N + "vDesc")?.Value, "-"))).Concat(CFe.Descendants("prod").Select(Function(P) If(P.Element("vDesc")?.Value, "-")))))
                Next
            End Sub, Linhas)
        Assert.Equal({"56.00 27.00 - 3.00 - 3.00", "56.00 22.00 - 8.00 - 8.00"}, Resultados)
    End Sub

    ''' <summary>
    ''' A sale to C2 (RJ, where P1's class has no operation: 001's own CFOP 5101), then on the same controller a new sale
    ''' with no customer: its P1 takes the class of the branch's state (SP: 5102, ICMS 00 at 18 %), not C2's.
    ''' </summary>
    <Fact>
    Public Sub Venda_Sem_Cliente_Apos_Outra_Usa_O_Estado_Da_Filial()
        Dim Linhas = Cadastros_Venda()
        Linhas("Cli_For") = {New Cli_For With {.Ordem = 6, .Estado = "RJ"}}
        Dim Itens As New List(Of View_Movimento_Prod_Serv)
        Consultas_Traduzidas_Testes.Servidor(
            Sub()
                S9_Ambiente.Ambiente.Filial_Atual.Instancia = New Filiais With {.Ordem = 3, .UF = "SP"}
                Dim Venda As New Classe_Movimento_Saida_Tela_Saida
                Venda.Nova_Linha()
                Venda.Controlador_Operacoes.Acha1_Movimento_Ordem(1)
                Venda.Inicia_Cli_For(6)
                Digitar(Venda, 0, Linhas)
                Venda.Gravar()
                Itens.Add(Venda.Controlador_Itens.Lista(0).Linha_Banco_Dados)
                Venda.Nova_Linha()
                Digitar(Venda, 0, Linhas)
                Itens.Add(Venda.Controlador_Itens.Lista(0).Linha_Banco_Dados)
            End Sub, Linhas)
        Assert.Equal({13, 11}, Itens.Select(Function(I) I.Ordem_CFOP_Prod_NF))
        Assert.Equal({"00", "18"}, {Itens(1).ICMS_CST_CSOSN, Itens(1).ICMS_Normal_Percentual.ToString("0")})
    End Sub

    ''' <summary>
    ''' A quote (005, no CFOP) of P1 to C1 in SP, seller 2, turned into a sale of 001 (its seller kept, its next item ready with it): its item takes the sale's CFOP and taxes (5102,
    ''' ICMS 00 at 18 %) and the sale's NF-e is built; given back in the sale's exchange, it takes the return's (003: 1202).
    ''' </summary>
    <Fact>
    Public Sub Itens_Trazidos_De_Outra_Operacao_Levam_O_CFOP_Desta()
        Dim Linhas = Cadastros_Venda()
        Dim Venda As Classe_Movimento_Saida_Tela_Saida = Nothing
        Consultas_Traduzidas_Testes.Servidor(
            Sub()
                S9_Ambiente.Ambiente.Filial_Atual.Instancia = New Filiais With {.Ordem = 3, .UF = "SP", .CNPJ = "12345678000195"}
                Venda = New Classe_Movimento_Saida_Tela_Saida
                Venda.Nova_Linha()
                Linhas("Operacoes") = {Operacoes(1)}
                Venda.Controlador_Operacoes.Acha1_Movimento_Ordem(5)
                Venda.Inicia_Cli_For(5)
                Linhas("Funcionarios") = {New Funcionarios With {.Ordem = 2}}
                Venda.Troca_Vendedor1(2)
                Digitar(Venda, 0, Linhas)
                Venda.Gravar()
                Linhas("Operacoes") = {Operacoes(0)}
                Linhas("View_Classe_Imposto_Operacao") = {Classes(0)}
                Assert.Null(Venda.Efetua_Copia_Saida(Operacoes(0), True, False).Result)
                Assert.Equal({2, 2, 0}, {Venda.Controlador_Vendedor_1.Linha.Ordem, Venda.Controlador_Itens.Linha.Linha_Banco_Dados.Ordem_Vendedor, Venda.Controlador_Itens.Linha.Linha_Banco_Dados.Numero_Linha})
                Venda.Gravar()
                Assert.Contains("certificado", Assert.Throws(Of InvalidOperationException)(Sub() Venda.Controlador_Movimento_NFe.Gerar_NFe_Movimento(S9_Ambiente.Enumerador.Movimento.Identificacao_Documento.NFe)).Message)
                Linhas("Operacoes") = {Operacoes(2)}
                Linhas("View_Classe_Imposto_Operacao") = {Classes(2)}
                Venda.Configuracoes_Movimento.OPERACAO_ENTRADA_TROCA_SIMPLIFICADA = 3
                Assert.Equal("", Venda.Adicionar_Prod_Serv_Troca_Simplificada(Venda.Controlador_Itens.Lista.Cast(Of Movimento_Item_Saida)()))
            End Sub, Linhas)
        Dim Vendido = Venda.Controlador_Itens.Lista(0).Linha_Banco_Dados
        Assert.Equal({11, 14}, {Vendido, Venda.Lista_Prod_Serv_Devolvidos(0).Linha_Banco_Dados}.Select(Function(I) I.Ordem_CFOP_Prod_NF))
        Assert.Equal(18D, Vendido.ICMS_Normal_Percentual)
    End Sub

    ''' <summary>
    ''' The sale of P1 to C1, 2 x 10,00 (ICMS 00 at 18 %: base 20,00, value 3,60), given back in the sale's exchange under the
    ''' return 003, for which P1's class has no row in SP: the returned item takes 003's CFOP and leaves the sale's ICMS behind,
    ''' its base and value with its rate.
    ''' </summary>
    <Fact>
    Public Sub Item_Trazido_Sem_Classe_Para_A_Operacao_Deixa_O_ICMS_Da_Origem()
        Dim Linhas = Cadastros_Venda()
        Dim Devolvido As View_Movimento_Prod_Serv = Nothing
        Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Venda = Venda_A_C1()
                Digitar(Venda, 0, Linhas, Quantidade:=2D, Preco_Unitario:=10D)
                Venda.Gravar()
                Linhas("Operacoes") = {New Operacoes With {.Ordem = 3, .Nome = "Devolução de venda", .Entrada_Saida = "E", .Ordem_CFOP_Prod_NF = 14}}
                Linhas("View_Classe_Imposto_Operacao") = New View_Classe_Imposto_Operacao() {}
                Venda.Configuracoes_Movimento.OPERACAO_ENTRADA_TROCA_SIMPLIFICADA = 3
                Assert.Equal("", Venda.Adicionar_Prod_Serv_Troca_Simplificada(Venda.Controlador_Itens.Lista.Cast(Of Movimento_Item_Saida)()))
                Devolvido = Venda.Lista_Prod_Serv_Devolvidos.Single().Linha_Banco_Dados
            End Sub, Linhas)
        Assert.Equal(14, Devolvido.Ordem_CFOP_Prod_NF)
        Assert.Equal({0D, 0D, 0D}, {Devolvido.ICMS_Normal_Percentual, Devolvido.ICMS_Normal_Base, Devolvido.ICMS_Normal_Valor})
    End Sub

    <Fact>
    Public Sub Nota_Complementar_Refere_A_Nota_De_Origem()
        Dim Nota As New View_Movimento_Resumo_NFe With {.Modelo = "55", .Serie = "1", .Numero = 14, .Tipo_Movimento = "S", .Data_Emissao = New Date(2024, 5, 2)}
        Dim Origem As String = "35240512345678000195550010000000121000000017"
        Dim XML = Montar_XML_NFe(Nota, "SP", "12345678000195", "Loja", "", Nothing, {New View_Movimento_Prod_Serv With {.Codigo = "A1", .Quantidade = 1, .Preco_Unitario = 5D}},
                                 "Venda", "5102", NFe_Tipo_Emissao.Normal, 1, False, Com_NCM, Classe_Movimento_NFe_Complementar.Finalidade_Complementar, Origem)
        Dim N As XNamespace = Namespace_NFe
        Dim Ide = XML.Descendants(N + "ide").First()
        Assert.Equal("2", Ide.Element(N + "finNFe").Value)
        Assert.Equal(Origem, Ide.Element(N + "cMunFG").ElementsAfterSelf().First().Element(N + "refNFe").Value)
    End Sub

    ''' <summary>
    ''' A sale whose referenced documents were typed (an NF-e by its key, twice, and a paper note 01 of F1, in RJ): its NF-e
    ''' refers to each once, in the order typed, right after cMunFG as layout 4.00 takes them, the paper note by its issuer's
    ''' state and CNPJ, month of issue, model, series and number.
    ''' </summary>
    <Fact>
    Public Sub Nota_Refere_Os_Documentos_Referenciados_Do_Movimento()
        Dim Chave = New String("3"c, 44)
        Dim Linhas = Cadastros_Venda()
        Linhas("Filiais_Certificados") = {New Filiais_Certificados With {.Ordem_Filial = 3, .Nome = "Loja Teste", .Impressao_Digital = Certificado_Teste().Thumbprint}}
        Dim Servidor As Sem_Servidor = Nothing
        Com_Certificado_Instalado(
            Sub() Servidor = Consultas_Traduzidas_Testes.Servidor(
                Sub()
                    Dim Venda = Venda_A_C1()
                    Digitar(Venda, 0, Linhas)
                    Venda.Gravar()
                    Linhas("Prod_Serv") = Produtos
                    Linhas("Cli_For") = {New Cli_For With {.Ordem = 5, .Estado = "SP"}, New Cli_For With {.Ordem = 7, .Estado = "RJ", .CNPJ = "11.222.333/0001-81"}}
                    Linhas("View_Movimento_Documentos_Fiscais_Referenciados_V103") = {
                        New View_Movimento_Documentos_Fiscais_Referenciados_V103 With {.Ordem = 1, .Tipo_Nota = "NFe", .Chave_Acesso = Chave},
                        New View_Movimento_Documentos_Fiscais_Referenciados_V103 With {.Ordem = 2, .Tipo_Nota = "NFe", .Chave_Acesso = Chave},
                        New View_Movimento_Documentos_Fiscais_Referenciados_V103 With {.Ordem = 3, .Tipo_Nota = "NF", .Modelo = "01", .Serie = "2", .Numero_Documento = 1231,
                                                                                      .Data_Emissao = #11/10/2026#, .Ordem_Fornecedor = 7}}
                    Venda.Controlador_Movimento_NFe.Gerar_NFe_Movimento(S9_Ambiente.Enumerador.Movimento.Identificacao_Documento.NFe)
                End Sub, Linhas))
        Dim N As XNamespace = Namespace_NFe
        Dim XML = XDocument.Parse(CStr(Servidor.Inserida("View_Movimento_Resumo_NFe")("XML_NFe")))
        Assert.Equal({"refNFe " & Chave, "refNF 33/2611/11222333000181/01/2/1231"},
                     XML.Descendants(N + "NFref").Elements().Select(Function(R) R.Name.LocalName & " " & If(R.HasElements, String.Join("/", R.Elements().Select(Function(E) E.Value)), R.Value)))
        Assert.Equal({"cMunFG", "NFref", "NFref", "tpImp", "tpEmis", "cDV", "tpAmb", "finNFe", "indFinal", "indPres", "procEmi", "verProc"},
                     XML.Descendants(N + "ide").Single().Elements().Select(Function(E) E.Name.LocalName).SkipWhile(Function(Nome) Nome <> "cMunFG"))
    End Sub

    <Fact>
    Public Sub Nota_E_Assinada_Com_O_Certificado()
        Dim Nota As New View_Movimento_Resumo_NFe With {.Modelo = "55", .Serie = "1", .Numero = 16, .Tipo_Movimento = "S", .Data_Emissao = New Date(2024, 5, 2)}
        Dim XML = Montar_XML_NFe(Nota, "SP", "12345678000195", "Loja", "", Nothing, {New View_Movimento_Prod_Serv With {.Codigo = "A1", .Quantidade = 1, .Preco_Unitario = 5D}},
                                 "Venda", "5102", NFe_Tipo_Emissao.Normal, 1, False, Com_NCM)
        Dim Certificado = Certificado_Teste()
        Dim Assinada As New Xml.XmlDocument With {.PreserveWhitespace = True}
        Assinada.LoadXml(Assinar_XML(XML, Certificado).ToString(SaveOptions.DisableFormatting))
        Dim Assinatura As New Security.Cryptography.Xml.SignedXml(Assinada)
        Assinatura.LoadXml(DirectCast(Assinada.GetElementsByTagName("Signature", "http://www.w3.org/2000/09/xmldsig#")(0), Xml.XmlElement))
        Assert.Equal("#NFe" & Nota.Chave_Acesso, DirectCast(Assinatura.SignedInfo.References(0), Security.Cryptography.Xml.Reference).Uri)
        Assert.True(Assinatura.CheckSignature(Certificado, True))
    End Sub

    <Fact>
    Public Sub Resposta_Da_Consulta_E_Hora_De_Saida()
        Dim Resposta = Retorno_Consulta_Situacao.Ler("<retConsSitNFe xmlns=""http://www.portalfiscal.inf.br/nfe""><cStat>100</cStat><xMotivo>Autorizado o uso da NF-e</xMotivo>" &
                                                     "<protNFe><infProt><nProt>135240000000001</nProt></infProt></protNFe></retConsSitNFe>")
        Assert.Equal(100, Resposta.cStat)
        Assert.Equal("135240000000001", Resposta.nProt)

        Dim Saida As New Hora_Saida_NFe With {.Data_Saida_Sem_Hora = New Date(2024, 1, 5), .Hora_Saida = "14:30"}
        Assert.Equal(New Date(2024, 1, 5, 14, 30, 0), Saida.Data_Hora().Value)
        Saida.Hora_Saida = ""
        Assert.Equal(New Date(2024, 1, 5), Saida.Data_Hora().Value)
    End Sub

    <Fact>
    Public Sub Inutilizacao_Confere_A_Faixa_E_Monta_O_Pedido()
        Dim Linha As New NFe_Inutilizacao With {.Modelo = "55", .Serie = 1, .Ano = 24, .Numero_Inicial = 10, .Numero_Final = 5, .Justificativa = "Numeração pulada por falha no sistema"}
        Assert.Equal("Número Final", Assert.Throws(Of S9_Excecao.Excecoes.Validacao.Campo_Incorreto)(Sub() Classe_NFe_Inutilizacao.Validar(Linha)).Nome_Campo)
        Linha.Numero_Final = 12
        Classe_NFe_Inutilizacao.Validar(Linha)
        Dim N As XNamespace = Namespace_NFe
        Dim XML = Classe_NFe_Inutilizacao.Montar_XML_Inutilizacao(Linha, "SP", "12345678000195", True)
        Assert.Equal("ID35241234567800019555001000000010000000012", XML.Descendants(N + "infInut").First().Attribute("Id").Value)
        Assert.Equal("INUTILIZAR", XML.Descendants(N + "xServ").First().Value)
    End Sub

    ''' <summary>
    ''' The tax authority's service, the branch's certificate installed: numbers 10 to 12 of series 1 voided through the
    ''' voiding controller are written with the protocol the SEFAZ gave; asked again, the SEFAZ refuses them (256), which
    ''' the controller throws with its reason.
    ''' </summary>
    <Fact>
    Public Sub Inutilizacao_E_Homologada_Pela_SEFAZ_Uma_Vez()
        Dim Linhas As New Dictionary(Of String, IEnumerable) From {
            {"Filiais_Certificados", {New Filiais_Certificados With {.Ordem_Filial = 3, .Nome = "Loja Teste", .Impressao_Digital = Certificado_Teste().Thumbprint}}}}
        Dim Recusa As Exception = Nothing
        Dim Servidor As Sem_Servidor = Nothing
        Na_Pasta_Do_Programa(Sub(Pasta) Com_Certificado_Instalado(
            Sub()
                Servidor = Consultas_Traduzidas_Testes.Servidor(
                    Sub()
                        S9_Ambiente.Ambiente.Filial_Atual.Instancia = New Filiais With {.Ordem = 3, .UF = "SP", .CNPJ = "12345678000195"}
                        For Each Vez In {1, 2}
                            Dim Inutilizacao As New Classe_NFe_Inutilizacao(S9_Ambiente.Enumerador.Movimento.Identificacao_Documento.NFe)
                            With Inutilizacao.Linha
                                .Numero_Inicial = 10
                                .Numero_Final = 12
                                .Justificativa = "Numeração pulada por falha no sistema"
                            End With
                            If Vez = 1 Then Inutilizacao.Enviar_Inutilizacao() Else Recusa = Assert.Throws(Of InvalidOperationException)(Sub() Inutilizacao.Enviar_Inutilizacao())
                        Next
                    End Sub, Linhas)
            End Sub))
        Assert.Matches("^135[0-9]{2}0{9}1$", CStr(Servidor.Inserida("NFe_Inutilizacao")("Protocolo")))
        Assert.Contains(": 256 - ", Recusa.Message)
    End Sub

    <Fact>
    Public Sub Consulta_Do_Servico_Pede_E_Le_O_Status()
        Dim N As XNamespace = Namespace_NFe
        Dim Pedido = Classe_NFe_Consulta_Situacao_Servico.Montar_XML_Consulta("MG", False)
        Assert.Equal("31", Pedido.Descendants(N + "cUF").First().Value)
        Assert.Equal("2", Pedido.Descendants(N + "tpAmb").First().Value)
        Dim Resposta = Classe_NFe_Consulta_Situacao_Servico.Retorno_Status_Servico.Ler(
            "<retConsStatServ xmlns=""http://www.portalfiscal.inf.br/nfe"" versao=""4.00""><cStat>107</cStat><xMotivo>Serviço em Operação</xMotivo><tMed>1</tMed></retConsStatServ>")
        Assert.Equal(107, Resposta.cStat)
        Assert.Equal(1, Resposta.tMed)
    End Sub

    <Fact>
    Public Sub Exportacao_Grava_O_XML_E_O_Cancelamento()
        Dim Pasta = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())
        IO.Directory.CreateDirectory(Pasta)
        Try
            Dim Autorizada = "<NFe xmlns=""http://www.portalfiscal.inf.br/nfe""><infNFe Id=""NFe444""><ide><tpAmb>2</tpAmb></ide></infNFe></NFe>"
            Dim Notas = {New View_Movimento_Resumo_NFe With {.Chave_Acesso = "111", .Situacao = "A", .XML_NFe = "<nfeProc/>"},
                         New View_Movimento_Resumo_NFe With {.Chave_Acesso = "444", .Situacao = "A", .XML_NFe = Autorizada, .Protocolo_Autorizacao = "135240000000009"},
                         New View_Movimento_Resumo_NFe With {.Chave_Acesso = "222", .Situacao = "C", .XML_NFe = "<nfeProc/>", .XML_Cancelamento = "<procEventoNFe/>"},
                         New View_Movimento_Resumo_NFe With {.Chave_Acesso = "333", .Situacao = "A"}}
            Assert.Equal(4, Classe_Movimento_NFe_Exportar_XML.Exportar(Notas, Pasta))
            Assert.True(IO.File.Exists(IO.Path.Combine(Pasta, "222-procEventoNFe.xml")))
            Assert.Equal("<nfeProc/>", IO.File.ReadAllText(IO.Path.Combine(Pasta, "111-procNFe.xml")))
            ' An authorised note goes out with its protocol.
            Dim Proc = XDocument.Load(IO.Path.Combine(Pasta, "444-procNFe.xml"))
            Dim N As XNamespace = Namespace_NFe
            Assert.Equal(N + "nfeProc", Proc.Root.Name)
            Assert.NotNull(Proc.Root.Element(N + "NFe"))
            Assert.Equal({"444", "135240000000009", "100"}, {"chNFe", "nProt", "cStat"}.Select(Function(C) Proc.Root.Element(N + "protNFe").Descendants(N + C).First().Value))
        Finally
            IO.Directory.Delete(Pasta, True)
        End Try
    End Sub

    <Fact>
    Public Sub Carta_De_Correcao_Pede_De_15_A_1000_Caracteres()
        Dim Evento As New NFe_Eventos With {.Chave_NFe = "35240112345678000195550010000001231000001234", .Texto = "curta demais"}
        Assert.Equal("Correção", Assert.Throws(Of S9_Excecao.Excecoes.Validacao.Campo_Incorreto)(Sub() Classe_NFe_Eventos.Validar_Evento(Evento, Tipo_Evento.Correcao, "")).Nome_Campo)
        Evento.Texto = New String("x"c, 1001)
        Assert.Throws(Of S9_Excecao.Excecoes.Validacao.Tamanho_String_Maior_Que_Permitido)(Sub() Classe_NFe_Eventos.Validar_Evento(Evento, Tipo_Evento.Correcao, ""))
        Evento.Texto = "Endereco de entrega correto: Rua B, 10"
        Classe_NFe_Eventos.Validar_Evento(Evento, Tipo_Evento.Correcao, "")
    End Sub

    <Fact>
    Public Sub Nota_Autorizada_Vira_Documento_Fiscal_Do_Movimento()
        ' The answer to a sending: the batch was processed (104), the note authorised (100) in its protocol.
        Dim Resposta = Retorno_Consulta_Situacao.Ler_Autorizacao("<retEnviNFe xmlns=""http://www.portalfiscal.inf.br/nfe""><cStat>104</cStat><xMotivo>Lote processado</xMotivo>" &
                                                                 "<protNFe><infProt><cStat>100</cStat><xMotivo>Autorizado o uso da NF-e</xMotivo><nProt>135240000000001</nProt></infProt></protNFe></retEnviNFe>")
        Assert.Equal(100, Resposta.cStat)
        Dim Nota As New View_Movimento_Resumo_NFe With {.Ordem_Movimento = 7, .Modelo = "55", .Serie = "1", .Numero = 42, .Chave_Acesso = New String("3"c, 44),
                                                        .Data_Emissao = New Date(2024, 5, 2), .Protocolo_Autorizacao = Resposta.nProt}
        Dim Documentos As New Classe_Movimento_Documentos_Fiscais
        Documentos.Inicia_Lista_Nao_Editavel({Preencher_Documento_Fiscal(Nota, New Movimento_Documentos_Fiscais)})
        Dim Documento = Documentos.Resumo_Documento("55")
        ' Issued here (P), as the sale screens' XML exports ask of an NF-e.
        Assert.Equal({"7", "P", "1", "42", Nota.Chave_Acesso, "135240000000001", "02/05/2024"},
                     {CStr(Documento.Ordem_Movimento), Documento.Tipo_Documento, Documento.Serie, Documento.Numero, Documento.Chave_Acesso, Documento.Protocolo_Autorizacao, Documento.Data_Emissao.Value.ToString("dd/MM/yyyy")})
    End Sub

    <Fact>
    Public Sub Documentos_Lidos_Dao_A_Linha_Do_Movimento()
        ' A movement with no document yet (a new sale before its NF-e): the exit-date request, the entry's third party
        ' check and the SAT e-mail read Linha, an empty row of the movement.
        Consultas_Traduzidas_Testes.Comandos(Sub()
                                                 Dim Documentos As New Classe_Movimento_Documentos_Fiscais
                                                 Documentos.Pesquisar(8)
                                                 Assert.Equal(8, Documentos.Linha.Ordem_Movimento)
                                                 Assert.True(String.IsNullOrEmpty(Documentos.Linha.Modelo))
                                                 Assert.False(Documentos.Acha1("59", 9))
                                                 Assert.Equal(9, Documentos.Linha.Ordem_Movimento)
                                                 Assert.True(String.IsNullOrEmpty(Documentos.Linha.XML_Autorizacao))
                                             End Sub)
    End Sub

End Class
