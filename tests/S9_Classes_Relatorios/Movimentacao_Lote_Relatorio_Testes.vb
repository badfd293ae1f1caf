Imports S9_Classes
Imports Xunit

Public Class Movimentacao_Lote_Relatorio_Testes

    <Fact>
    Public Sub Saldo_Do_Lote_Apos_Cada_Movimento_Em_Ordem_De_Data()
        Dim Movimentos = {New Linha_Movimentacao_Lote With {.Data = #3/5/2026#, .Sequencia = 9, .Tipo = "Saída", .Quantidade = 3D},
                          New Linha_Movimentacao_Lote With {.Data = #3/1/2026#, .Sequencia = 2, .Tipo = "Entrada", .Quantidade = 10D},
                          New Linha_Movimentacao_Lote With {.Data = #3/5/2026#, .Sequencia = 8, .Tipo = "Saída", .Quantidade = 1D}}
        Dim Linhas = Classe_Movimentacao_Lote_Relatorio.Com_Saldo(Movimentos)
        Assert.Equal({2, 8, 9}, Linhas.Select(Function(L) L.Sequencia))
        Assert.Equal({10D, 9D, 6D}, Linhas.Select(Function(L) L.Saldo))
    End Sub

End Class
