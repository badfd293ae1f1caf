Imports S9_Classes
Imports Xunit

Public Class Contas_Bancarias_Faixa_Codigo_Testes

    <Fact>
    Public Sub Proximo_Codigo_Da_Faixa_E_O_Primeiro_Livre_Dentro_Dela()
        Assert.Equal(10L, Classe_Contas_Bancarias_Configuracoes.Primeiro_Livre(10, 20, {1L, 2L, 3L}))
        Assert.Equal(12L, Classe_Contas_Bancarias_Configuracoes.Primeiro_Livre(10, 20, {10L, 11L, 13L, 25L}))
        Assert.Equal(1L, Classe_Contas_Bancarias_Configuracoes.Primeiro_Livre(0, 5, {}))
        Assert.Equal(0L, Classe_Contas_Bancarias_Configuracoes.Primeiro_Livre(3, 4, {3L, 4L}))
    End Sub

End Class
