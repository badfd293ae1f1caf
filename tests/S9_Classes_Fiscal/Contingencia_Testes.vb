Imports S9_Ambiente.Enumerador.Movimento.NFe
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Contingencia_Testes

    <Fact>
    Public Sub Contingencia_Exige_Justificativa_De_15_A_256_Caracteres()
        Dim Linha As New NFe_Contingencia With {.Tipo_Contingencia = CStr(CInt(NFe_Tipo_Emissao.SVC_AN)), .Justificativa = "  "}
        Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Classe_NFe_Contingencia.Validar(Linha))
        Linha.Justificativa = "sem internet"
        Assert.Throws(Of Campo_Incorreto)(Sub() Classe_NFe_Contingencia.Validar(Linha))
        Linha.Justificativa = New String("x"c, 257)
        Assert.Throws(Of Tamanho_String_Maior_Que_Permitido)(Sub() Classe_NFe_Contingencia.Validar(Linha))
        Linha.Justificativa = "  SEFAZ fora do ar desde as 10h  "
        Classe_NFe_Contingencia.Validar(Linha)
        Assert.Equal("SEFAZ fora do ar desde as 10h", Linha.Justificativa)
        ' The return to normal issuing needs no justification.
        Classe_NFe_Contingencia.Validar(New NFe_Contingencia With {.Tipo_Contingencia = "1"})
    End Sub

    <Fact>
    Public Sub Contingencia_Da_NFCe_Muda_So_O_Modo_Da_NFCe_Da_Filial()
        Dim Filial As New Filiais With {.NFe_Tipo_Emissao = NFe_Tipo_Emissao.Normal, .NFCe_Tipo_Emissao = NFe_Tipo_Emissao.Normal}
        Classe_NFe_Contingencia.Aplicar(Filial, New NFe_Contingencia With {.Modelo = "65", .Tipo_Contingencia = CStr(CInt(NFe_Tipo_Emissao.Contingencia_OffLine))})
        Assert.Equal(CInt(NFe_Tipo_Emissao.Contingencia_OffLine), Filial.NFCe_Tipo_Emissao)
        Assert.Equal(CInt(NFe_Tipo_Emissao.Normal), Filial.NFe_Tipo_Emissao)
        Classe_NFe_Contingencia.Aplicar(Filial, New NFe_Contingencia With {.Modelo = "55", .Tipo_Contingencia = CStr(CInt(NFe_Tipo_Emissao.SVC_AN))})
        Assert.Equal(CInt(NFe_Tipo_Emissao.SVC_AN), Filial.NFe_Tipo_Emissao)
        ' The movement screens warn of the modes that are not normal.
        Assert.Equal("NF-e em contingência SVC-AN (Sefaz Virtual Nacional)", Classe_NFe_Contingencia.Aviso_Contingencia(Filial.NFe_Tipo_Emissao, NFe_Tipo_Emissao.Normal))
        Assert.Equal("", Classe_NFe_Contingencia.Aviso_Contingencia(NFe_Tipo_Emissao.Normal, NFe_Tipo_Emissao.Normal))
    End Sub

    ''' <summary>
    ''' In SVC-AN contingency the notes go to the SVC-AN address saved on the web services screen, and back in normal
    ''' issuing to the normal one.
    ''' </summary>
    <Fact>
    Public Sub Notas_Vao_Aos_Enderecos_Do_Modo_Da_Filial()
        Dim Normal As New NFe_WebServices With {.Ordem = 1, .Modelo = "55", .Tipo_Emissao = NFe_Tipo_Emissao.Normal, .Servico = "Autorizacao_NFe", .URL = "https://nfe.sefaz.sp.gov.br/NFeAutorizacao4"}
        Dim SVC As New NFe_WebServices With {.Ordem = 2, .Modelo = "55", .Tipo_Emissao = NFe_Tipo_Emissao.SVC_AN, .Servico = "Autorizacao_NFe", .URL = "https://www.svc.fazenda.gov.br/NFeAutorizacao4"}
        Dim Usados As New List(Of String)
        Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Filial = S9_Ambiente.Ambiente.Filial_Atual.Instancia
                Classe_NFe_Contingencia.Aplicar(Filial, New NFe_Contingencia With {.Modelo = "55", .Tipo_Contingencia = CStr(CInt(NFe_Tipo_Emissao.SVC_AN))})
                Call New Classe_NFe_WebServices(Filial.NFe_Tipo_Emissao, S9_Ambiente.Enumerador.Movimento.Identificacao_Documento.NFe).Atualiza_Ambiente_WebServices()
                Usados.Add(Classe_NFe_WebServices.Endereco("55", "Autorizacao_NFe"))
                Classe_NFe_Contingencia.Aplicar(Filial, New NFe_Contingencia With {.Modelo = "55", .Tipo_Contingencia = CStr(CInt(NFe_Tipo_Emissao.Normal))})
                Usados.Add(Classe_NFe_WebServices.Endereco("55", "Autorizacao_NFe"))
            End Sub, New Dictionary(Of String, IEnumerable) From {{"NFe_WebServices", {Normal, SVC}}})
        Assert.Equal({SVC.URL, Normal.URL}, Usados)
    End Sub

End Class
