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

    ''' <summary>
    ''' After a split of 2, Limpar empties the quantity box, whose text the screen's binding gives to Qtd through its type's
    ''' converter: the quantity is empty and Fracionar refuses it on "Quantidade".
    ''' </summary>
    <Fact>
    Public Sub Quantidade_Limpa_Recusa_O_Fracionamento()
        Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Fracionamento As New Classe_Movimento_Prod_Serv_Fracionamento With {.Ordem_Produto = 1, .Qtd = 2D}
                Fracionamento.Qtd = ComponentModel.TypeDescriptor.GetConverter(GetType(Classe_Movimento_Prod_Serv_Fracionamento).GetProperty("Qtd").PropertyType).ConvertFrom("")
                Assert.Equal("Quantidade", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Fracionamento.Fracionar()).Nome_Campo)
            End Sub, New Dictionary(Of String, IEnumerable) From {
                {"View_Prod_Serv_Fracionamento", {New S9_Classe_Dados.View_Prod_Serv_Fracionamento With {.Ordem_Prod_Serv = 1, .Ordem_Prod_Serv_Fracionado = 2, .Quantidade = 12D}}}})
    End Sub

End Class
