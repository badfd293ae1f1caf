Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados
Imports Xunit

Public Class Lancar_Componentes_Industria_Testes

    <Fact>
    Public Sub Componentes_Pedem_Produto_Composto_E_Quantidade()
        Dim Lancamento As New Classe_Movimento_Lancar_Componentes_Industria(Nothing)
        Dim Sem_Produto = Assert.ThrowsAsync(Of Campo_Obrigatorio_Branco)(Function() Lancamento.Carregar_Componentes_Produto_Composto(New Funcoes_Util_Dados.Retorno_Encontra_Produto, 2D)).Result
        Assert.Equal("Produto", Sem_Produto.Nome_Campo)

        Dim Sem_Quantidade = Assert.ThrowsAsync(Of Campo_Obrigatorio_Branco)(Function() Lancamento.Carregar_Componentes_Produto_Composto(New Funcoes_Util_Dados.Retorno_Encontra_Produto With {.Ordem = 5}, 0D)).Result
        Assert.Equal("Quantidade", Sem_Quantidade.Nome_Campo)
    End Sub

End Class
