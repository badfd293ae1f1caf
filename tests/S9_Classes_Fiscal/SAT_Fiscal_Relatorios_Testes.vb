Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class SAT_Fiscal_Relatorios_Testes

    <Fact>
    Public Sub Rede_Do_SAT_Exige_Os_Campos_Do_Tipo_Escolhido_E_Vai_Como_Config()
        Dim Rede As New Classe_Sat_Interface_Rede.Configuracao_Rede
        Classe_Sat_Interface_Rede.Validar(Rede)
        Rede.tipoLan = "IPFIX"
        Assert.Equal("IP SAT", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Classe_Sat_Interface_Rede.Validar(Rede)).Nome_Campo)
        Rede = New Classe_Sat_Interface_Rede.Configuracao_Rede With {.tipoInter = "WIFI", .SSID = "LOJA", .seg = "WPA-PERSONAL"}
        Assert.Equal("Senha Wi-Fi", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Classe_Sat_Interface_Rede.Validar(Rede)).Nome_Campo)
        Rede = New Classe_Sat_Interface_Rede.Configuracao_Rede With {.proxy = "1", .proxy_ip = "10.0.0.1", .proxy_porta = "3128"}
        Assert.Equal("Usuário Proxy", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Classe_Sat_Interface_Rede.Validar(Rede)).Nome_Campo)

        Dim XML = XElement.Parse(Classe_Sat_Interface_Rede.Gerar_XML(Rede))
        Assert.Equal("config", XML.Name.LocalName)
        Assert.Equal("ETHE", XML.Element("tipoInter").Value)
        Assert.Equal("3128", XML.Element("proxy_porta").Value)
    End Sub

    <Fact>
    Public Sub Listas_Da_Rede_Do_SAT_Oferecem_Os_Codigos_Que_A_Config_Guarda()
        ' The screen's boxes list the enums as Tipo_Enum does; the value chosen is the entry's code.
        Dim Codigos = Function(Tipo As Type) JaltaRio_Funcoes.Ex_Enumeradores.Listar(Of Object)(Tipo).Select(Function(E) CStr(E.Codigo)).ToList()
        Dim Rede As New Classe_Sat_Interface_Rede.Configuracao_Rede
        Assert.Equal({"ETHE", "WIFI"}, Codigos(GetType(S9_Ambiente.Enumerador.SAT.Tipo_Rede_Sat)))
        Assert.Equal({"DHCP", "IPFIX"}, Codigos(GetType(S9_Ambiente.Enumerador.SAT.Tipo_Lan_Sat)))
        Assert.Contains(Rede.seg, Codigos(GetType(S9_Ambiente.Enumerador.SAT.Tipo_Seguranca_Rede_Sem_Fio_Sat)))
        Assert.Equal({"0", "1", "2"}, Codigos(GetType(S9_Ambiente.Enumerador.SAT.Tipo_Proxy_Sat)))
    End Sub

    <Fact>
    Public Sub Log_Do_SAT_Vem_Em_Base64_Linha_A_Linha()
        Dim Log As New Classe_SAT_Extrair_Logs
        Dim Texto = Convert.ToBase64String(Text.Encoding.UTF8.GetBytes("20260101 ligado" & vbCrLf & "20260101 venda" & vbLf))
        Log.Ler_Resposta("123|15000|Transferência completa|||" & Texto)
        Assert.Equal({"20260101 ligado", "20260101 venda"}, Log.Linhas_Log)
        Log.Ler_Resposta("124|15001|Transferência em andamento|||")
        Assert.Equal("15001", Log.Codigo_Mensagem_Retorno)
        Assert.Empty(Log.Linhas_Log)
    End Sub

    <Fact>
    Public Sub Exportacao_De_CFe_Pela_Faixa_De_Numeros()
        Assert.True(Classe_SAT_Exportar_XML.Na_Faixa("000150", 100, 200))
        Assert.False(Classe_SAT_Exportar_XML.Na_Faixa("99", 100, 200))
        Assert.True(Classe_SAT_Exportar_XML.Na_Faixa("5000", 100, 0))
        Dim Exportar As New Classe_SAT_Exportar_XML With {.Caminho = "x", .Nota_Inicial = 10, .Nota_Final = 5}
        Exportar.Detalhe_Filial.Valor_Salvar = 1
        Assert.Equal("Nota Inicial", Assert.Throws(Of Campo_Incorreto)(Sub() Exportar.Validar()).Nome_Campo)
    End Sub

    <Fact>
    Public Sub Status_Do_SAT_Le_Os_Campos_Da_Resposta()
        Dim Status = Classe_Sat_Consulta_Status_Operacao.Ler_Resposta("1|10000|Resposta com sucesso|||900004019|DHCP|10.0.0.5|00:11|255.255.255.0|10.0.0.1|8.8.8.8|8.8.4.4|CONECTADO|ALTO|4 GB|1 GB|20260101120000|01.00.00|00.07|35260111|35260100|35260111|20260101110000|20260101115000|20250101|20300101|0")
        Assert.Equal("10000", Status.Codigo_Mensagem_Retorno)
        Assert.Equal("10.0.0.5", Status.Info_IP)
        Assert.Equal("8.8.8.8 / 8.8.4.4", Status.Info_DNS12)
        Assert.Equal("1 GB / 4 GB", Status.Info_Memoria_Total_Dispo)
        Assert.Equal("20300101", Status.Info_Data_Vencimento_Certificado_Instaldo)
        Assert.Equal("0", Status.Info_Estado_operacao_SAT)
    End Sub

    <Fact>
    Public Sub Configuracao_Do_SAT_Exige_Fabricante_Oferecido_E_Codigo_De_Ativacao()
        Dim Configuracao As New Classe_Configuracao_SAT
        Assert.Equal("Informe o fabricante do SAT.", Configuracao.Validar_Dados())
        Configuracao.SatProviders.StrFabricante = "OUTRO"
        Assert.Contains("OUTRO", Configuracao.Validar_Dados())
        Configuracao.SatProviders.StrFabricante = "Tanca"
        Assert.Equal("Informe o código de ativação do SAT.", Configuracao.Validar_Dados())
        Configuracao.SatProviders.StrCodAtivacao = "12345678"
        Assert.Equal("", Configuracao.Validar_Dados())
    End Sub

End Class
