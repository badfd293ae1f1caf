Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Movimentacao_Produto_Serie_Relatorio_Testes

    <Fact>
    Public Sub Exige_Produto_E_Periodo_Em_Ordem()
        Dim Relatorio As New Classe_Movimentacao_Produto_Serie_Relatorio With {.Data_Inicial = #3/10/2026#, .Data_Final = #3/1/2026#}
        Assert.Equal("Produto", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Relatorio.Validar()).Nome_Campo)

        Relatorio.Detalhe_Produto.Desabilita_Buscas = True
        Relatorio.Detalhe_Produto.Valor_Salvar = 7
        Assert.Equal("Data Final", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Relatorio.Validar()).Nome_Campo)
    End Sub

End Class
