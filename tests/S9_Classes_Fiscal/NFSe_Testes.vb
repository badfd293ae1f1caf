Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class NFSe_Testes

    <Fact>
    Public Sub Envio_Em_Lote_Nao_Reenvia_Autorizada_E_Guarda_Os_Erros()
        Dim NFSe As New Classe_Movimento_NFSe
        NFSe.Lista_Selecionada.Add(New View_Movimento_Resumo_NFSe With {.Numero_RPS = 7, .Situacao = "A"})
        NFSe.Lista_Selecionada.Add(New View_Movimento_Resumo_NFSe With {.Numero_RPS = 8, .Situacao = ""})
        NFSe.Enviar_NFSe_Selecionadas()
        Assert.Equal(2, NFSe.Lista_Erros.Count)
        Assert.Equal("RPS 7: A NFS-e já está autorizada.", NFSe.Lista_Erros(0))
        Assert.StartsWith("RPS 8: ", NFSe.Lista_Erros(1))
        Assert.Equal("", NFSe.Mensagem)
    End Sub

End Class
