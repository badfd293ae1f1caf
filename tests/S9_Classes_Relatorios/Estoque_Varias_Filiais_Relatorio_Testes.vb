Imports S9_Classes
Imports Xunit

Public Class Estoque_Varias_Filiais_Relatorio_Testes

    <Fact>
    Public Sub Saldo_De_Cada_Produto_Em_Cada_Filial()
        Dim Movimentos = {Tuple.Create(7, 1, True, 10D), Tuple.Create(7, 1, False, 4D), Tuple.Create(7, 2, True, 3D), Tuple.Create(8, 1, False, 2D)}
        Dim Saldos = Classe_Estoque_Varias_Filiais_Relatorio.Saldos(Movimentos)
        Assert.Equal(6D, Saldos(Tuple.Create(7, 1)))
        Assert.Equal(3D, Saldos(Tuple.Create(7, 2)))
        Assert.Equal(-2D, Saldos(Tuple.Create(8, 1)))
    End Sub

End Class
