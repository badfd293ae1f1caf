Imports S9_Classes
Imports Xunit

Public Class Estoque_Serie_Relatorio_Testes

    <Fact>
    Public Sub Serie_Em_Estoque_Quando_Entrou_Mais_Vezes_Do_Que_Saiu()
        Dim Movimentos = {Tuple.Create(1, True), Tuple.Create(1, False), Tuple.Create(2, True), Tuple.Create(3, True), Tuple.Create(3, False), Tuple.Create(3, True)}
        Assert.Equal({2, 3}, Classe_Estoque_Serie_Relatorio.Em_Estoque(Movimentos))
    End Sub

End Class
