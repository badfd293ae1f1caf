Imports S9_Classes
Imports Xunit

Public Class NFSe_Testes

    <Fact>
    Public Sub Retorno_Da_Prefeitura_Pede_Uma_NFSe_Selecionada()
        Dim NFSe As New Classe_Movimento_NFSe
        Assert.Equal("Selecione uma NFS-e.", Assert.Throws(Of InvalidOperationException)(Sub() NFSe.Retorno()).Message)
    End Sub

End Class
