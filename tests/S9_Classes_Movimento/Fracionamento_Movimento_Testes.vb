Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Fracionamento_Movimento_Testes

    <Fact>
    Public Sub Fracionar_Exige_Produto_E_Da_A_Quantidade_Vezes_A_Do_Fracionado()
        Dim Fracionamento As New Classe_Movimento_Prod_Serv_Fracionamento
        Assert.Equal("Produto", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Fracionamento.Fracionar()).Nome_Campo)
        Assert.Equal(36D, Classe_Movimento_Prod_Serv_Fracionamento.Quantidade_Fracionada(3D, New Produto_Fracionado With {.Quantidade = 12D}))
    End Sub

End Class
