Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Exportacao_Testes

    <Fact>
    Public Sub Exportacao_Pede_Drawback_Ou_Registro_Chave_De_44_Digitos_E_Quantidade()
        Dim Chave = New String("1"c, 44)
        Classe_Movimento_Prod_Serv_Exportacao.Validar(New Movimento_Prod_Serv_Exportacao With {.Ato_Concessao = "20230001"})
        Classe_Movimento_Prod_Serv_Exportacao.Validar(New Movimento_Prod_Serv_Exportacao With {.Numero_Registro_Exportacao = "123", .Chave_NFe = Chave, .Quantidade_Exportada = 2})

        Assert.Equal("Drawback", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Classe_Movimento_Prod_Serv_Exportacao.Validar(New Movimento_Prod_Serv_Exportacao)).Nome_Campo)
        Assert.Equal("Número", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Classe_Movimento_Prod_Serv_Exportacao.Validar(New Movimento_Prod_Serv_Exportacao With {.Chave_NFe = Chave, .Quantidade_Exportada = 2})).Nome_Campo)
        Assert.Equal("Chave da NF-e", Assert.Throws(Of Campo_Incorreto)(Sub() Classe_Movimento_Prod_Serv_Exportacao.Validar(New Movimento_Prod_Serv_Exportacao With {.Numero_Registro_Exportacao = "123", .Chave_NFe = "123", .Quantidade_Exportada = 2})).Nome_Campo)
        Assert.Equal("Qtde. Exportada", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Classe_Movimento_Prod_Serv_Exportacao.Validar(New Movimento_Prod_Serv_Exportacao With {.Numero_Registro_Exportacao = "123", .Chave_NFe = Chave})).Nome_Campo)
    End Sub

End Class
