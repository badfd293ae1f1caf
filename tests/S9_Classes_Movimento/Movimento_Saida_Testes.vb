Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Movimento_Saida_Testes

    <Fact>
    Public Sub Mensagem_Da_Cidade_Antes_Da_Do_Estado()
        Dim Mensagens = New List(Of Mensagem_Cidade_Estado) From {
            New Mensagem_Cidade_Estado With {.Tipo = "E", .Estado = "RJ", .Mensagem = "Estado"},
            New Mensagem_Cidade_Estado With {.Tipo = "C", .Estado = "RJ", .Cidade = "Niterói", .Mensagem = "Cidade"}}
        Assert.Equal("Cidade", Classe_Movimento.Mensagem_Da_Cidade(Mensagens, "NITERÓI "))
        Assert.Equal("Estado", Classe_Movimento.Mensagem_Da_Cidade(Mensagens, "Petrópolis"))
        Assert.Equal("", Classe_Movimento.Mensagem_Da_Cidade(Mensagens.Where(Function(M) M.Tipo = "C"), "Petrópolis"))
    End Sub

End Class
