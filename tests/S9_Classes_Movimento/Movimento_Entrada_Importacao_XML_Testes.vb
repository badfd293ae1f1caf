Imports System.IO
Imports S9_Classes
Imports Xunit

Public Class Movimento_Entrada_Importacao_XML_Testes

    Private Const Nota As String =
        "<nfeProc xmlns=""http://www.portalfiscal.inf.br/nfe"" versao=""4.00""><NFe><infNFe Id=""NFe35240312345678000199550010000001231000001234"" versao=""4.00"">" &
        "<ide><natOp>VENDA</natOp><mod>55</mod><serie>1</serie><nNF>123</nNF><dhEmi>2024-03-05T10:30:00-03:00</dhEmi></ide>" &
        "<emit><CNPJ>12345678000199</CNPJ><xNome>Fornecedor</xNome><CRT>1</CRT></emit>" &
        "<det nItem=""1""><prod><cProd>A1</cProd><cEAN>7891234567895</cEAN><xProd>Caneta</xProd><CFOP>5102</CFOP><uCom>CX</uCom><qCom>2.0000</qCom><vUnCom>30.00</vUnCom><vProd>60.00</vProd><vDesc>6.00</vDesc></prod>" &
        "<imposto><ICMS><ICMSSN102><orig>0</orig><CSOSN>102</CSOSN></ICMSSN102></ICMS><PIS><PISOutr><CST>49</CST></PISOutr></PIS></imposto></det>" &
        "<det nItem=""2""><prod><cProd>S1</cProd><xProd>Montagem</xProd><CFOP>5933</CFOP><uCom>UN</uCom><qCom>1</qCom><vUnCom>15</vUnCom><vProd>15</vProd></prod>" &
        "<imposto><ISSQN><vBC>15</vBC><vAliq>2</vAliq><vISSQN>0.30</vISSQN></ISSQN></imposto></det>" &
        "<total><ICMSTot><vProd>75.00</vProd><vDesc>6.00</vDesc><vNF>69.00</vNF></ICMSTot></total>" &
        "<cobr><dup><nDup>001</nDup><dVenc>2024-04-05</dVenc><vDup>69.00</vDup></dup></cobr>" &
        "</infNFe></NFe><protNFe><infProt><chNFe>35240312345678000199550010000001231000001234</chNFe><nProt>135240000000001</nProt></infProt></protNFe></nfeProc>"

    <Fact>
    Public Sub Le_Nota_Itens_Impostos_E_Protocolo()
        Dim Lida = nfeProc.Ler(New StringReader(Nota))
        Dim Inf = Lida.NFe.infNFe
        Assert.Equal("35240312345678000199550010000001231000001234", Inf.Chave)
        Assert.Equal(#2024-03-05 10:30:00#, Inf.ide.Data_Emissao.Value.AddHours(0))
        Assert.Equal(2, Inf.det.Count)
        Assert.Equal(2D, Inf.det(0).prod.qCom)
        Assert.Equal("102", Inf.det(0).imposto.ICMS.Grupo.CSOSN)
        Assert.NotNull(Inf.det(0).imposto.ICMS.ICMSSN102)
        Assert.NotNull(Inf.det(1).imposto.ISSQN)
        Assert.Equal(69D, Inf.total.ICMSTot.vNF)
        Assert.Equal(69D, Inf.cobr.dup.Single.vDup)
        Assert.Equal("135240000000001", Lida.protNFe.infProt.nProt)

        Dim Sem_Protocolo = Nota.Substring(Nota.IndexOf("<NFe>")).Replace("<NFe>", "<NFe xmlns=""http://www.portalfiscal.inf.br/nfe"">")
        Sem_Protocolo = Sem_Protocolo.Substring(0, Sem_Protocolo.IndexOf("<protNFe>"))
        Assert.Equal(2, nfeProc.Ler(New StringReader(Sem_Protocolo)).NFe.infNFe.det.Count)
        Assert.Throws(Of InvalidDataException)(Function() nfeProc.Ler(New StringReader("<outro/>")))
    End Sub

    <Fact>
    Public Sub Item_Importado_Toma_Preco_Desconto_CFOP_E_Impostos_Da_Nota()
        Dim Det = nfeProc.Ler(New StringReader(Nota.Replace("<vDesc>6.00</vDesc>", "<vFrete>4.00</vFrete><vDesc>6.00</vDesc><vOutro>2.00</vOutro>"))).NFe.infNFe.det(0)
        Dim Item As New Movimento_Item_Importacao_XML
        Item.Quantidade = 12
        Classe_Importacao_XML.Preencher_Item(Item, Det, 24, True)
        Assert.Equal(2.5D, Item.Preco_Unitario)
        Assert.Equal({3D, 2D, 1D}, {Item.Linha_Banco_Dados.Desconto_Valor, Item.Linha_Banco_Dados.Frete_Valor, Item.Linha_Banco_Dados.Despesa_Acessoria})
        Assert.Equal(27D, Item.Preco_Total_Com_Desconto)
        Assert.Equal("1102", Item.Linha_Banco_Dados.CFOP_NF)
        Assert.Equal("102", Item.Linha_Banco_Dados.ICMS_CST_CSOSN)
        Assert.Equal("49", Item.Linha_Banco_Dados.PIS_COFINS_CST)

        ' A det of 3 units over three rows of 1: each row its share, the last what the others left, so that they add up.
        Dim Det_3 = nfeProc.Ler(New StringReader(Nota.Replace("<vDesc>6.00</vDesc>", "<vFrete>1.00</vFrete><vDesc>6.00</vDesc><vOutro>2.00</vOutro>"))).NFe.infNFe.det(0)
        Dim Linhas = Enumerable.Range(0, 3).Select(Function(I) New Movimento_Item_Importacao_XML With {.Quantidade = 1}).ToList()
        For i = 0 To 2
            Classe_Importacao_XML.Preencher_Item(Linhas(i), Det_3, 3, True, Linhas.Take(i))
        Next
        Assert.Equal({0.33D, 0.33D, 0.34D}, Linhas.Select(Function(L) L.Linha_Banco_Dados.Frete_Valor))
        Assert.Equal({0.67D, 0.67D, 0.66D}, Linhas.Select(Function(L) L.Linha_Banco_Dados.Despesa_Acessoria))
    End Sub

    ''' <summary>
    ''' The settings offer taking the ICMS from the XML (an option other than not importing it); with it, an item of ICMS00
    ''' (base 106,00 at 18 %: 19,08), 5 x 20,00, carries the XML's CST, base, rate and value; split over grades of 3 and 2, each
    ''' row carries its share of the base and value (63,60 / 11,45 and 42,40 / 7,63).
    ''' </summary>
    <Fact>
    Public Sub Item_Importado_Com_O_ICMS_Do_XML_Toma_Base_Aliquota_E_Valor()
        Dim Nao_Importar = JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Movimento.Importar_XML_ICMS.Nao_Importar_Impostos_ICMS_do_XML)
        Assert.Contains(JaltaRio_Funcoes.Ex_Enumeradores.Listar(Of S9_Ambiente.Enumerador.Movimento.Importar_XML_ICMS)(Nothing), Function(O) Not O.Codigo.Equals(Nao_Importar))
        Dim Det = nfeProc.Ler(New StringReader(Nota.Replace("<ICMSSN102><orig>0</orig><CSOSN>102</CSOSN></ICMSSN102>",
                                                             "<ICMS00><orig>0</orig><CST>00</CST><vBC>106.00</vBC><pICMS>18.00</pICMS><vICMS>19.08</vICMS></ICMS00>"))).NFe.infNFe.det(0)
        Dim Item As New Movimento_Item_Importacao_XML With {.Quantidade = 5}
        Classe_Importacao_XML.Preencher_Item(Item, Det, 5, True)
        With Item.Linha_Banco_Dados
            Assert.Equal("00", .ICMS_CST_CSOSN)
            Assert.Equal({106D, 18D, 19.08D}, {.ICMS_Normal_Base, .ICMS_Normal_Percentual, .ICMS_Normal_Valor})
        End With
        Dim Tres As New Movimento_Item_Importacao_XML With {.Quantidade = 3}, Dois As New Movimento_Item_Importacao_XML With {.Quantidade = 2}
        Classe_Importacao_XML.Preencher_Item(Tres, Det, 5, True)
        Classe_Importacao_XML.Preencher_Item(Dois, Det, 5, True, {Tres})
        Assert.Equal({63.6D, 11.45D, 42.4D, 7.63D}, {Tres.Linha_Banco_Dados.ICMS_Normal_Base, Tres.Linha_Banco_Dados.ICMS_Normal_Valor, Dois.Linha_Banco_Dados.ICMS_Normal_Base, Dois.Linha_Banco_Dados.ICMS_Normal_Valor})
    End Sub

    ''' <summary>
    ''' The note imported into a purchase (its file read, Realiza_Importacao) gives its product the registered CFOP of entry
    ''' (1102 for the note's 5102): its key, code and name, as the tax check's magnifier does, so that check's F2 finds it.
    ''' </summary>
    <Fact>
    Public Sub Item_Importado_Toma_O_CFOP_De_Entrada_Cadastrado()
        Dim Arquivo = Path.GetTempFileName()
        File.WriteAllText(Arquivo, Nota)
        Dim Compra As Classe_Movimento_Entrada_Tela_Entrada = Nothing
        Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Compra = New Classe_Movimento_Entrada_Tela_Entrada
                Compra.Nova_Linha()
                Compra.Controlador_Importacao_XML.Caminho_Arquivo = Arquivo
                Compra.Controlador_Importacao_XML.Carregar_Arquivo_XML()
                Compra.Controlador_Importacao_XML.Realiza_Importacao()
            End Sub, New Dictionary(Of String, IEnumerable) From {
                {"Prod_Serv", {New S9_Classe_Dados.Prod_Serv With {.Ordem = 5, .Codigo = "A1", .Nome = "Caneta", .Tipo = "P"}}},
                {"CFOP", {New S9_Classe_Dados.CFOP With {.Ordem = 7, .Codigo = "1102", .Nome = "Compra para comercialização"}}}})
        File.Delete(Arquivo)
        With Compra.Controlador_Itens.Lista_Produtos_Sem_Excluidos.Single().Linha_Banco_Dados
            Assert.Equal({"7", "1102", "Compra para comercialização"}, {CStr(.Ordem_CFOP_Prod_NF), .Codigo_CFOP_Prod_NF, .Nome_CFOP_Prod_NF})
        End With
    End Sub

    <Fact>
    Public Sub Regras_De_CFOP_Casas_E_Regime_Do_ICMS()
        Assert.Equal("1102", Classe_Importacao_XML.CFOP_Entrada("5102"))
        Assert.Equal("2405", Classe_Importacao_XML.CFOP_Entrada("6.405"))
        Assert.Equal("3101", Classe_Importacao_XML.CFOP_Entrada("7101"))
        Assert.Equal(2, Classe_Importacao_XML.Casas_Decimais(1.25D))
        Assert.Equal(0, Classe_Importacao_XML.Casas_Decimais(3.0D))
        Assert.Equal("102", Classe_Importacao_XML.Codigo_ICMS_Do_Regime("102", True))
        Assert.Equal("", Classe_Importacao_XML.Codigo_ICMS_Do_Regime("00", True))
        Assert.Equal("", Classe_Importacao_XML.Codigo_ICMS_Do_Regime("102", False))
        Assert.Equal("60", Classe_Importacao_XML.Codigo_ICMS_Do_Regime("60", False))
    End Sub

    ''' <summary>
    ''' A return's seller typed by his code in the XML import's sellers panel (where its code box binds) is found by it, with
    ''' the name its name box shows, so Ok takes him and the import writes his key (Ordem) as the movement's seller.
    ''' </summary>
    <Fact>
    Public Sub Vendedor_Digitado_Pelo_Codigo_E_Achado_Com_Seu_Nome()
        Const Painel = "UC_Movimento_Importar_XML_Vendedores"
        Dim Importacao As Classe_Importacao_XML = Nothing
        Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Importacao = New Classe_Importacao_XML(Nothing)
                Campos_Ligados_Testes.Escrever(Importacao, Campos_Ligados_Testes.Caminho(Painel, "Vendedor1_Busca", "Text"), "011")
            End Sub, New Dictionary(Of String, IEnumerable) From {{"Funcionarios", {New S9_Classe_Dados.Funcionarios With {.Ordem = 5, .Codigo = "011", .Apelido = "Ana", .Ordem_Cli_For = 40}}}})
        Assert.Equal(5, CInt(Importacao.Detalhe_Vendedor1.Valor_Salvar))
        Assert.Equal("Ana", Campos_Ligados_Testes.Ler(Importacao, Campos_Ligados_Testes.Caminho(Painel, "Vendedor1_Nome_Busca", "Text")))
    End Sub

    ''' <summary>
    ''' A new purchase of supplier 7 with an imported item, read again by its key (0) as the tax screen does on Voltar, stays as
    ''' it was, and the product typed next is added beside the imported one.
    ''' </summary>
    <Fact>
    Public Sub Compra_Nova_Lida_De_Novo_Pela_Tela_De_Impostos_Fica_Como_Estava()
        Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Compra As New Classe_Movimento_Entrada_Tela_Entrada
                Compra.Nova_Linha()
                Compra.Linha.Ordem_Cli_For = 7
                Compra.Adiciona_Prod_Serv(New Movimento_Item_Entrada With {.Quantidade = 2D}).Wait()
                Compra.Acha1(Compra.Linha.Ordem, False, False)
                Assert.Equal(7, Compra.Linha.Ordem_Cli_For)
                Compra.Controlador_Itens.Linha.Quantidade = 1D
                Compra.Adiciona_Prod_Serv(True)
                Assert.Equal(2, Compra.Controlador_Itens.Lista_Sem_Excluidos.Count)
            End Sub)
    End Sub

End Class
