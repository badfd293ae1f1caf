Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class NFe_Destinadas_Testes

    <Fact>
    Public Sub Consulta_E_Download_Sem_Comunicacao_Deixam_As_Notas_Como_Estao()
        Dim Anterior = Ambiente.Filial_Atual.Instancia
        Try
            Ambiente.Filial_Atual.Instancia = New Filiais With {.UF = "SP", .CNPJ = "12.345.678/0001-95"}
            Dim Controlador As New Classe_NFe_Destinadas_Notas
            Dim Nota As New NFe_Destinadas_Notas With {.Ordem = 1, .Chave_NFe = "35240312345678000195550010000012341876543210"}
            Controlador.Inicia_Lista_Nao_Editavel({Nota})

            Assert.Contains("SEFAZ", Controlador.Consultar_Sefaz().Result)
            Assert.Same(Nota, Assert.Single(Controlador.Lista.Cast(Of NFe_Destinadas_Notas)()))

            Controlador.Linha = Nota
            Assert.Equal(Controlador.Download_NFe().Result, Controlador.Informacoes_Download)
            Assert.Contains("<chNFe>" & Nota.Chave_NFe & "</chNFe>", Controlador.Download_XML_Envio)
            Assert.True(String.IsNullOrEmpty(Nota.NFe_Zip))
        Finally
            Ambiente.Filial_Atual.Instancia = Anterior
        End Try
    End Sub

End Class
