Imports S9_Classes
Imports Xunit

Public Class Layout_Impressao_Testes

    <Fact>
    Public Sub Arquivo_Com_Layout_De_Outro_Tipo_Nao_E_Importado()
        Dim Arquivo = IO.Path.GetTempFileName()
        Try
            IO.File.WriteAllText(Arquivo, "<Layout_Impressao Nome=""Etiqueta 3 colunas"" Tipo_Layout=""E"" />")
            Dim Erro = Assert.Throws(Of Exception)(Sub() Call New Classe_Layout_Impressao().Importa_Arquivo(Arquivo, "N"))
            Assert.Equal("O arquivo não contém um layout do tipo escolhido.", Erro.Message)
        Finally
            IO.File.Delete(Arquivo)
        End Try
    End Sub

End Class
