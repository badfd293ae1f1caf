Imports S9_Classes
Imports Xunit

Public Class Checkout_Testes

    <Fact>
    Public Sub Movimento_Tomado_So_Livre_E_Pelo_Primeiro_Da_Fila()
        Assert.True(Classe_Movimento_Checkout.Pode_Tomar(0, {}, 5))
        Assert.True(Classe_Movimento_Checkout.Pode_Tomar(0, {5, 8}, 5))
        Assert.False(Classe_Movimento_Checkout.Pode_Tomar(0, {8, 5}, 5))
        Assert.False(Classe_Movimento_Checkout.Pode_Tomar(8, {}, 5))
        Assert.False(Classe_Movimento_Checkout.Pode_Tomar(5, {}, 5))
    End Sub

End Class
