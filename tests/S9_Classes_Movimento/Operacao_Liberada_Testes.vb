Imports S9_Classes
Imports Xunit

Public Class Operacao_Liberada_Testes

    <Fact>
    Public Sub Funcionario_Com_Operacoes_Liberadas_Usa_So_Elas()
        Assert.True(Classe_Movimento.Operacao_Liberada(New List(Of Integer), 9))
        Assert.True(Classe_Movimento.Operacao_Liberada(New List(Of Integer) From {3, 9}, 9))
        Assert.False(Classe_Movimento.Operacao_Liberada(New List(Of Integer) From {3}, 9))
    End Sub

End Class
