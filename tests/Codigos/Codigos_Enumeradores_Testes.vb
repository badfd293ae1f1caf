Imports JaltaRio_Funcoes
Imports S9_Ambiente.Enumerador
Imports Xunit

''' <summary>
''' The codes S9_Ambiente's enums give through JaltaRio_Funcoes' reader must be the ones the
''' screens store and compare with.
''' </summary>
Public Class Codigos_Enumeradores_Testes

    <Fact>
    Public Sub Tipo_Do_Produto_Tem_A_Letra_Que_As_Telas_De_Produto_Gravam()
        Assert.Equal("G", Ex_Enumeradores.Ler_Codigo(Tipos_Prod_Serv.Grade))
        Assert.Equal("L", Ex_Enumeradores.Ler_Codigo(Tipos_Prod_Serv.Lote))
        Assert.Equal("S", Ex_Enumeradores.Ler_Codigo(Tipos_Prod_Serv.Serie))
        Assert.Equal("E", Ex_Enumeradores.Ler_Codigo(Tipos_Prod_Serv.Edicao))
        Assert.Equal("V", Ex_Enumeradores.Ler_Codigo(Tipos_Prod_Serv.Servico))
        ' The exchange screen reads the stored letter back and compares with Produto_Lote.
        Assert.Equal(Tipos_Prod_Serv.Produto_Lote, Ex_Enumeradores.Ler_Item(Of Tipos_Prod_Serv, String)("L", False))
        Assert.Equal(Tipos_Prod_Serv.Grade_Pai, Ex_Enumeradores.Ler_Item(Of Tipos_Prod_Serv, String)("G", False))
        Assert.Equal("Servico", Ex_Enumeradores.Ler_Nome(Tipos_Prod_Serv.Servicos))
        ' A type no member has (an empty new line) must not take the serial or lot branch.
        Assert.False([Enum].IsDefined(GetType(Tipos_Prod_Serv), Ex_Enumeradores.Ler_Item(Of Tipos_Prod_Serv, String)("", False)))
    End Sub

    <Fact>
    Public Sub Cadastro_De_Clientes_E_Fornecedores_Le_Tipo_E_Pessoa_Pela_Letra()
        Assert.Equal("F", Ex_Enumeradores.Ler_Codigo(Tipos_Cliente.Fornecedor))
        Assert.Equal("Cliente", Ex_Enumeradores.Ler_Nome(Ex_Enumeradores.Ler_Item(Of Tipos_Cliente, String)("C", False)))
        Assert.Equal("F", Ex_Enumeradores.Ler_Codigo(Fisica_Juridica_Cliente.Física))
        Assert.Equal("EX", Ex_Enumeradores.Ler_Codigo(Estados.Exterior))
    End Sub

    <Fact>
    Public Sub Operacao_E_Transporte_Pelas_Letras_Gravadas()
        Assert.Equal(Tipos_Operacao.Saída, Ex_Enumeradores.Ler_Item(Of Tipos_Operacao, String)("S", False))
        Assert.Equal(Tipos_Operacao.Saida, Ex_Enumeradores.Ler_Item(Of Tipos_Operacao, String)("Saida", True))
        Assert.Equal("E", Ex_Enumeradores.Ler_Codigo(Tipos_Operacao.Entrada))
        Assert.Equal("T", Ex_Enumeradores.Ler_Codigo(Tipo_Transporte.Transportadora))
        ' The operation types: NFC-e only with "VND", the branch transfer looks up "TRS" operations,
        ' a customer return ("DEV") asks for the seller.
        Assert.Equal("VND", Ex_Enumeradores.Ler_Codigo(Operacao_Saida.Venda))
        Assert.Equal("TRS", Ex_Enumeradores.Ler_Codigo(Operacao_Saida.Transferencia))
        Assert.Equal("DEV", Ex_Enumeradores.Ler_Codigo(Operacao_Entrada.Devolucao_de_Mercadoria_de_Cliente))
    End Sub

    <Fact>
    Public Sub Codigos_Fiscais_Sao_Os_Publicados()
        ' The FCI field of the movement screens shows for the origins with import content.
        Assert.Equal({3, 5, 8}, {Ex_Enumeradores.Ler_Codigo(Origem_Mercadoria.Mercadoria_Pos_Importacao_CE),
                                 Ex_Enumeradores.Ler_Codigo(Origem_Mercadoria.Mercadoria_Pos_Importacao_Adicao_de_CE),
                                 Ex_Enumeradores.Ler_Codigo(Origem_Mercadoria.Mercadoria_Pos_Importacao_PI)})
        ' The sale screen finds the NFC-e and SAT documents by their fiscal model code.
        Assert.Equal("65", Ex_Enumeradores.Ler_Codigo(Movimento.Tipos_Modelos_Entrada.NFCe))
        Assert.Equal("59", Ex_Enumeradores.Ler_Codigo(Movimento.Tipos_Modelos_Entrada.SAT))
        Assert.Equal("55", Ex_Enumeradores.Ler_Codigo(Movimento.Tipos_Modelos_Entrada.Saida_NFe))
        ' The recipient NF-e query marks a cancelled note with situation 3.
        Assert.Equal(3, Ex_Enumeradores.Ler_Codigo(Movimento.NFe.Situacao_NFe_Consulta.Cancelada))
        ' The SAT network screen clears the Wi-Fi fields for an Ethernet interface, DHCP clears the
        ' fixed address.
        Assert.Equal("ETHE", Ex_Enumeradores.Ler_Codigo(SAT.Tipo_Rede_Sat.Ethernet))
        Assert.Equal("NONE", Ex_Enumeradores.Ler_Codigo(SAT.Tipo_Seguranca_Rede_Sem_Fio_Sat.Nenhuma))
        Assert.Equal("DHCP", Ex_Enumeradores.Ler_Codigo(SAT.Tipo_Lan_Sat.DHCP))
    End Sub

End Class
