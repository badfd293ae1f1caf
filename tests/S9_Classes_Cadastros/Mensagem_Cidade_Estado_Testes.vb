Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Mensagem_Cidade_Estado_Testes

    <Fact>
    Public Sub Mensagem_De_Cidade_Exige_A_Cidade_E_A_De_Estado_Nao()
        Classe_Mensagem_Cidade_Estado.Validar(New Mensagem_Cidade_Estado With {.Ordem_Filial = 1, .Tipo = "E", .Estado = "SP", .Mensagem = "ICMS ST recolhido"})
        Classe_Mensagem_Cidade_Estado.Validar(New Mensagem_Cidade_Estado With {.Ordem_Filial = 1, .Tipo = "C", .Estado = "SP", .Cidade = "Campinas", .Mensagem = "Entrega só pela manhã"})

        Assert.Equal("Cidade", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Classe_Mensagem_Cidade_Estado.Validar(New Mensagem_Cidade_Estado With {.Ordem_Filial = 1, .Tipo = "C", .Estado = "SP", .Mensagem = "x"})).Nome_Campo)
        Assert.Equal("Filial", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Classe_Mensagem_Cidade_Estado.Validar(New Mensagem_Cidade_Estado With {.Tipo = "E", .Estado = "SP", .Mensagem = "x"})).Nome_Campo)
        Assert.Equal("Mensagem", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Classe_Mensagem_Cidade_Estado.Validar(New Mensagem_Cidade_Estado With {.Ordem_Filial = 1, .Tipo = "E", .Estado = "SP", .Mensagem = " "})).Nome_Campo)
    End Sub

End Class
