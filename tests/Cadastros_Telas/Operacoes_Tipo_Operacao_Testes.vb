Imports S9_Ambiente.Enumerador
Imports S9_Classe_Dados
Imports Xunit

Public Class Operacoes_Tipo_Operacao_Testes

    ''' <summary>The operations screen picks the entry or exit permission from Tipo_Operacao, kept in Entrada_Saida.</summary>
    <Fact>
    Public Sub Tipo_Operacao_Le_E_Grava_Entrada_Saida()
        Dim Operacao As New Operacoes With {.Entrada_Saida = "E"}
        Assert.Equal(Tipos_Operacao.Entrada, Operacao.Tipo_Operacao)

        Operacao.Entrada_Saida = "S"
        Assert.Equal(Tipos_Operacao.Saida, Operacao.Tipo_Operacao)

        Operacao.Tipo_Operacao = Tipos_Operacao.Entrada
        Assert.Equal("E", Operacao.Entrada_Saida)
    End Sub

End Class
