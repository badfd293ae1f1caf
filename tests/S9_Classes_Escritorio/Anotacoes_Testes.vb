Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Anotacoes_Testes

    <Fact>
    Public Sub Anotacao_Sem_Texto_Nao_E_Gravada()
        Dim Anotacoes As New Classe_Anotacoes With {.Linha = New Anotacoes With {.Titulo = "Reunião", .Descricao = ""}}

        Assert.Equal("Descrição", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Anotacoes.Gravar_Linha()).Nome_Campo)
    End Sub

End Class
