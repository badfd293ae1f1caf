Imports S9_Ambiente.Enumerador.Relatorios
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Folha_Despacho_Relatorios_Testes

    <Fact>
    Public Sub Folha_De_Despacho_Enderecada_Ao_Endereco_Escolhido_Com_O_Envio_E_Em_PPLA()
        Dim Cliente As New Cli_For With {.Nome = "ANA", .Endereco = "RUA A", .Numero = "10", .Bairro = "CENTRO", .CEP = "01000-000", .Cidade = "SAO PAULO", .Estado = "SP",
                                         .Endereco_Entr = "RUA B, 5", .Cidade_Entr = "SANTOS", .Estado_Entr = "SP"}
        Dim Folha As New Classe_Folha_De_Despacho_Relatorio(Cliente) With {.Tipo_Envio = "Outros", .Outros = "Motoboy", .Observacao = "Frágil"}

        Assert.Equal({"DESTINATÁRIO:", "ANA", "RUA A, 10", "CENTRO", "CEP 01000-000 - SAO PAULO/SP", "Envio: Motoboy", "Frágil"}, Folha.Linhas_Folha())

        Folha.Tipo_Entrega = Tipo_Entrega_Folha_Despacho.Endereco_De_Entrega
        Folha.Tipo_Envio = "Sedex"
        Assert.Equal({"DESTINATÁRIO:", "ANA", "RUA B, 5", "SANTOS/SP", "Envio: Sedex", "Frágil"}, Folha.Linhas_Folha())

        Folha.Tipo_Entrega = Tipo_Entrega_Folha_Despacho.Endereco_De_Cobranca
        Assert.Equal("Usar", Assert.Throws(Of Campo_Incorreto)(Sub() Folha.Linhas_Folha()).Nome_Campo)
        Folha.Layout = -1
        Assert.Equal("Layout", Assert.Throws(Of Campo_Incorreto)(Sub() Folha.Linhas_Folha()).Nome_Campo)

        Folha.Temperatura_Argox = 12
        Folha.Margem_Esquerda = 20
        Folha.Margem_Superior = 10
        Assert.Equal(ChrW(2) & "L" & vbCr & "D11" & vbCr & "H12" & vbCr & "191100003900020ANA" & vbCr & "191100003600020RUA A" & vbCr & "E" & vbCr,
                     Folha.Comandos_Argox(New List(Of String) From {"ANA", "RUA A"}))
    End Sub

End Class
