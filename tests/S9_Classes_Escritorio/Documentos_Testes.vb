Imports S9_Classes
Imports Xunit

Public Class Documentos_Testes

    <Fact>
    Public Sub Arquivo_E_Mostrado_Conforme_A_Extensao_E_Formato_Desconhecido_E_Recusado()
        Assert.Equal(9999, Classe_Documentos.Tipo_Stream_Do_Arquivo("C:\docs\foto.JPG"))
        Assert.Equal(4, Classe_Documentos.Tipo_Stream_Do_Arquivo("pagina.html"))
        Assert.Equal(512, Classe_Documentos.Tipo_Stream_Do_Arquivo("contrato.pdf"))
        Assert.Equal(4096, Classe_Documentos.Tipo_Stream_Do_Arquivo("carta.docx"))
        Assert.Equal(64, Classe_Documentos.Tipo_Stream_Do_Arquivo("antigo.doc"))
        Assert.Throws(Of S9_Excecao.Excecoes.Validacao.Campo_Incorreto)(Function() Classe_Documentos.Tipo_Stream_Do_Arquivo("planilha.xls"))
    End Sub

    <Fact>
    Public Sub Documento_Sem_Arquivo_Nao_E_Gravado_E_A_Tela_Aponta_O_Botao_De_Adicionar()
        Dim Documentos As New Classe_Documentos With {.Linha = New S9_Classe_Dados.View_Documentos With {.Titulo = "Contrato"}}

        Assert.Equal("Documento", Assert.Throws(Of S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco)(Sub() Documentos.Gravar_Linha()).Nome_Campo)
    End Sub

End Class
