Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Documentos_Referenciados_Testes

    <Fact>
    Public Sub Documento_Referenciado_Checado_Conforme_O_Tipo()
        Dim NFe As New View_Movimento_Documentos_Fiscais_Referenciados_V103 With {.Tipo_Nota = "NFe", .Chave_Acesso = "123"}
        Assert.Equal("Chave NF-e", Assert.Throws(Of Campo_Incorreto)(Sub() Classe_Movimento_Documentos_Fiscais_Referenciados.Validar(NFe)).Nome_Campo)
        NFe.Chave_Acesso = New String("3"c, 44)
        Classe_Movimento_Documentos_Fiscais_Referenciados.Validar(NFe)

        Dim Papel As New View_Movimento_Documentos_Fiscais_Referenciados_V103 With {.Tipo_Nota = "NF", .Modelo = "01", .Serie = "1", .Numero_Documento = 15, .Data_Emissao = #1/5/2024#}
        Assert.Equal("Fornecedor", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Classe_Movimento_Documentos_Fiscais_Referenciados.Validar(Papel)).Nome_Campo)
        Assert.Equal("Tipo Doc. Ref.", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Classe_Movimento_Documentos_Fiscais_Referenciados.Validar(New View_Movimento_Documentos_Fiscais_Referenciados_V103)).Nome_Campo)
    End Sub

    <Fact>
    Public Sub Nota_De_Outra_Movimentacao_So_Referenciada_Se_Autorizada()
        Dim Documento As New View_Movimento_Documentos_Fiscais_Referenciados_V103
        Dim Nota As New Movimento_Documentos_Fiscais With {.Modelo = "55", .Serie = "1", .Numero = "123", .Chave_Acesso = New String("3"c, 44), .Data_Emissao = #1/5/2024#}
        Assert.Equal("NF-e não Autorizada", Assert.Throws(Of Campo_Incorreto)(Sub() Classe_Movimento_Documentos_Fiscais_Referenciados.Preencher(Documento, Nota, "S")).Nome_Campo)
        Nota.Protocolo_Autorizacao = "135240000000001"
        Classe_Movimento_Documentos_Fiscais_Referenciados.Preencher(Documento, Nota, "Saida")
        Assert.Equal("NFe", Documento.Tipo_Nota)
        Assert.Equal("S", Documento.Tipo_Documento)
        Assert.Equal(123, Documento.Numero_Documento)
        Assert.Equal(Nota.Chave_Acesso, Documento.Chave_Acesso)
    End Sub

    ''' <summary>The document typed for a movement not written yet (the exchange's return) is checked and kept as typed, not written.</summary>
    <Fact>
    Public Sub Documento_De_Movimento_Nao_Gravado_Fica_Como_Digitado()
        Dim Chave = New String("3"c, 44)
        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(Sub()
                                                                Dim Documentos As New Classe_Movimento_Documentos_Fiscais_Referenciados
                                                                Documentos.Nova_Linha()
                                                                Documentos.Linha.Tipo_Nota = "NFe"
                                                                Assert.Equal("Chave NF-e", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Documentos.Gravar_Linha(True)).Nome_Campo)
                                                                Documentos.Linha.Chave_Acesso = Chave
                                                                Documentos.Gravar_Linha(True)
                                                                Assert.Equal(Chave, Documentos.Linha.Chave_Acesso)
                                                            End Sub)
        Assert.DoesNotContain(Servidor.Comandos, Function(C) C.StartsWith("INSERT"))
    End Sub

End Class
