Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Ordem_Coleta_Relatorio_Testes

    <Fact>
    Public Sub Ordem_De_Coleta_Exige_A_Transportadora()
        Dim Ordem_Coleta As New Classe_Rel_Ordem_Coleta
        Ordem_Coleta.Detalhe_Frete.Desabilita_Buscas = True
        Ordem_Coleta.Detalhe_Frete.Valor_Salvar = 3
        Assert.Equal("Transportadora", Assert.ThrowsAsync(Of Campo_Obrigatorio_Branco)(Function() Ordem_Coleta.Imprimir()).Result.Nome_Campo)
    End Sub

End Class
