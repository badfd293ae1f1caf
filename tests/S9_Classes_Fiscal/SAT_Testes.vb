Imports System.Xml.Linq
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class SAT_Testes

    <Fact>
    Public Sub Venda_Para_O_SAT_Tem_Total_E_Documento_Valido()
        Assert.True(Classe_Movimento_SAT.Documento_Valido("52998224725"))
        Assert.True(Classe_Movimento_SAT.Documento_Valido("11222333000181"))
        Assert.False(Classe_Movimento_SAT.Documento_Valido("52998224724"))
        Assert.False(Classe_Movimento_SAT.Documento_Valido("11111111111"))

        Dim Venda As New Movimento With {.Preco_Final_Somado = 0}
        Assert.Equal("Valor Total", Assert.Throws(Of Campo_Incorreto)(Sub() Classe_Movimento_SAT.Valida_Movimento_SAT(Venda)).Nome_Campo)
        Venda.Preco_Final_Somado = 10
        Venda.NFCE_Cupom_Documento_Cliente = "529.982.247-24"
        Assert.Equal("CPF/CNPJ do Consumidor", Assert.Throws(Of Campo_Incorreto)(Sub() Classe_Movimento_SAT.Valida_Movimento_SAT(Venda)).Nome_Campo)
        Venda.NFCE_Cupom_Documento_Cliente = "529.982.247-25"
        Classe_Movimento_SAT.Valida_Movimento_SAT(Venda)
    End Sub

    <Fact>
    Public Sub Erros_Do_Envio_Sao_Os_Da_Resposta_Com_Erro_Do_SAT()
        Dim SAT As New Classe_Movimento_SAT(Nothing)
        Assert.Empty(SAT.Erros)
        SAT.Retorno_SAT = New Classe_Movimento_SAT.Retorno With {.Codigo = "07001", .Mensagem = "Código de ativação inválido", .houveErro = True}
        Assert.Equal({"07001 - Código de ativação inválido"}, SAT.Erros)
    End Sub

    <Fact>
    Public Sub CFe_E_Montado_Da_Venda()
        Dim Venda As New Movimento With {.Preco_Final_Somado = 25D, .NFCE_Cupom_Documento_Cliente = "529.982.247-25"}
        Dim Itens = {New View_Movimento_Prod_Serv With {.Codigo = "A1", .Nome = "Caneta", .Quantidade = 2, .Preco_Unitario = 10D, .Desconto_Valor = 1D,
                                                         .Codigo_CFOP_Prod_NF = "5102", .ICMS_CST_CSOSN = "00", .ICMS_Normal_Percentual = 18D},
                     New View_Movimento_Prod_Serv With {.Codigo = "B2", .Nome = "Borracha", .Quantidade = 1, .Preco_Unitario = 6D, .CFOP_NF = "5405", .ICMS_CST_CSOSN = "60"}}
        Dim Classe As New View_Classe_Imposto_Operacao With {.PIS_COFINS_CST = "01", .PIS_Percentual_Norm = 1.65D, .COFINS_Percentual_Norm = 7.6D}
        Dim XML = XDocument.Parse(Classe_Movimento_SAT.Montar_XML_CFe(Venda, Itens, Function(I) New Classe_Movimento_NFe.Dados_Fiscais_Item With {.NCM = "96081000", .Classe_Imposto = Classe},
                                                                       "11.222.333/0001-81", "ASSINATURA", "7", "12.345.678/0001-95", "123.456", {New KeyValuePair(Of String, Decimal)("01", 25D)}))
        Assert.Equal({"11222333000181", "ASSINATURA", "007"}, XML.Root.Element("infCFe").Element("ide").Elements().Select(Function(E) E.Value))
        Assert.Equal("52998224725", XML.Descendants("dest").Elements("CPF").First().Value)
        Dim Primeiro = XML.Descendants("det").First()
        Assert.Equal({"A1", "96081000", "5102", "2.0000", "1.00"}, {"cProd", "NCM", "CFOP", "qCom", "vDesc"}.Select(Function(C) Primeiro.Descendants(C).First().Value))
        Assert.Equal("18.00", Primeiro.Descendants("ICMS00").Elements("pICMS").First().Value)
        Assert.Equal({"19.00", "0.0165"}, {"vBC", "pPIS"}.Select(Function(C) Primeiro.Descendants("PISAliq").Elements(C).First().Value))
        Assert.Equal({"5405", "60"}, {XML.Descendants("det").Last().Descendants("CFOP").First().Value, XML.Descendants("det").Last().Descendants("ICMS40").Elements("CST").First().Value})
        Assert.Equal({"01", "25.00"}, XML.Descendants("MP").Elements().Select(Function(E) E.Value))
    End Sub

    <Fact>
    Public Sub Cancelamento_Do_CFe_Leva_A_Chave_E_O_Consumidor_Da_Venda()
        Dim XML = XDocument.Parse(Classe_Movimento_SAT.Montar_XML_CFe_Cancelamento("35240511222333000181590000000000011234567890", "11.222.333/0001-81",
                                                                                   "ASSINATURA", "7", "529.982.247-25"))
        Dim Info = XML.Root.Element("infCFe")
        Assert.Equal("CFeCanc", XML.Root.Name.LocalName)
        Assert.Equal("CFe35240511222333000181590000000000011234567890", Info.Attribute("chCanc").Value)
        Assert.Equal({"ide", "emit", "dest", "total", "infAdic"}, Info.Elements().Select(Function(E) E.Name.LocalName))
        Assert.Equal({"11222333000181", "ASSINATURA", "007"}, Info.Element("ide").Elements().Select(Function(E) E.Value))
        Assert.Equal("52998224725", Info.Element("dest").Element("CPF").Value)
    End Sub

    ''' <summary>
    ''' The program's SAT, activated with the branch's code: the CF-e of a sale of P1 (10,00) sent by its controller is
    ''' written as the sale's document (model 59, number 000001, the SAT's key, the CF-e completed with its total); sent
    ''' again with another code in the branch's settings it is refused (06001); its cancellation marks the document.
    ''' </summary>
    <Fact>
    Public Sub CFe_Da_Venda_E_Emitido_E_Cancelado_Pelo_SAT()
        NFe_Testes.Na_Pasta_Do_Programa(
            Sub(Pasta)
                Dim Linhas = NFe_Testes.Cadastros_Venda()
                Dim Configuracao As New Configuracao_SAT With {.Ordem = 1, .Ordem_Filial = 3, .Codigo_Ativacao = "12345678"}
                Linhas("Configuracao_SAT") = {Configuracao}
                Dim Venda As Classe_Movimento_Saida_Tela_Saida = Nothing
                Dim Emissao = Consultas_Traduzidas_Testes.Servidor(
                    Sub()
                        Venda = NFe_Testes.Venda_A_C1()
                        NFe_Testes.Digitar(Venda, 0, Linhas, Preco_Unitario:=10D)
                        Venda.Controlador_Itens.Lista_Sem_Excluidos.Single().Linha_Banco_Dados.PIS_COFINS_CST = "49"
                        Venda.Gravar()
                        Venda.Controlador_Movimento_SAT.Enviar().Wait()
                        Configuracao.Codigo_Ativacao = "87654321"
                        Assert.Throws(Of AggregateException)(Sub() Venda.Controlador_Movimento_SAT.Enviar().Wait())
                        Assert.Equal("06001", Venda.Controlador_Movimento_SAT.Retorno_SAT.Codigo)
                        Configuracao.Codigo_Ativacao = "12345678"
                    End Sub, Linhas).Inserida("Movimento_Documentos_Fiscais")
                Assert.Equal({"59", "000001", "35"}, {Emissao("Modelo"), Emissao("Numero"), CStr(Emissao("Chave_Acesso")).Substring(0, 2)})
                Assert.Equal(44, CStr(Emissao("Chave_Acesso")).Length)
                Assert.Contains("<vCFe>10.00</vCFe>", CStr(Emissao("XML_Autorizacao")))
                Linhas("Movimento_Documentos_Fiscais") = {New Movimento_Documentos_Fiscais With {.Ordem = CInt(Emissao("Ordem")), .Ordem_Movimento = Venda.Linha.Ordem, .Modelo = "59",
                                                                                               .Chave_Acesso = CStr(Emissao("Chave_Acesso"))}}
                Dim Cancelamento = Consultas_Traduzidas_Testes.Servidor(
                    Sub()
                        S9_Ambiente.Ambiente.Filial_Atual.Instancia = New Filiais With {.Ordem = 3, .UF = "SP", .CNPJ = "12345678000195"}
                        Venda.Controlador_Movimento_SAT.Cancelar()
                        ' Read again as its export reads it, on the same screen.
                        Venda.Controlador_Documentos_Fiscais.Pesquisar(Venda.Linha.Ordem)
                        Assert.StartsWith("<CFeCanc>", Venda.Controlador_Documentos_Fiscais.Resumo_Documento("59").XML_Cancelamento)
                    End Sub, Linhas).Atualizada("Movimento_Documentos_Fiscais")
                Assert.Contains(True, Cancelamento.Values)
                Assert.Contains(Cancelamento.Values.OfType(Of String)(), Function(XML) XML.StartsWith("<CFeCanc>"))
            End Sub)
    End Sub

    <Fact>
    Public Sub Troca_Do_Codigo_De_Ativacao_Confere_Os_Codigos()
        Dim Troca As New Classe_SAT_Trocar_Codigo_Ativacao With {.Codigo_Ativacao = "12345678"}
        Assert.Equal("Novo Codigo", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Troca.Validar()).Nome_Campo)
        Troca.Novo_Codigo_Ativacao = "curto"
        Troca.Confirma_Codigo_Ativacao = "curto"
        Assert.Equal("Novo Codigo", Assert.Throws(Of Campo_Incorreto)(Sub() Troca.Validar()).Nome_Campo)
        Troca.Novo_Codigo_Ativacao = "novocodigo1"
        Assert.Equal("Confirma Codigo", Assert.Throws(Of Campo_Incorreto)(Sub() Troca.Validar()).Nome_Campo)
        Troca.Confirma_Codigo_Ativacao = "novocodigo1"
        Troca.Validar()
    End Sub

    <Fact>
    Public Sub Teste_Fim_A_Fim_Le_Codigos_Data_E_Chave_Da_Resposta()
        Dim Teste As New Classe_SAT_Teste_Fim_a_Fim
        Teste.Ler_Resposta("123|09000|Emitido com sucesso|0000|Autorizado||20261219083015|000123|CFe35261211222333000181590000000000011234567890")
        Assert.Equal("09000", Teste.Codigo_Mensagem_Retorno)
        Assert.Equal("Autorizado", Teste.Mensagem_SEFAZ)
        Assert.Equal("19/12/2026 08:30:15", Teste.Data)
        Assert.Equal("CFe35261211222333000181590000000000011234567890", Teste.Chave_Consulta)
        Assert.Contains("<CNPJ>11222333000181</CNPJ>", Classe_SAT_Teste_Fim_a_Fim.XML_Teste("", "11.222.333/0001-81", ""))
    End Sub

End Class
