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

    ''' <summary>Two products may hold a lot of the same name: the lot typed is looked up among the chosen product's lots, again when the product changes.</summary>
    <Fact>
    Public Sub Lote_Digitado_E_Procurado_Entre_Os_Do_Produto()
        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Relatorio As New Classe_Movimentacao_Lote_Relatorio
                Relatorio.Detalhe_Prod_Serv.Desabilita_Buscas = True
                Relatorio.Detalhe_Prod_Serv.Valor_Salvar = 5
                Relatorio.Detalhe_Prod_Serv_Lote.Valor_Chave = "L-01"
                Relatorio.Detalhe_Prod_Serv.Valor_Salvar = 6
            End Sub)
        Dim Busca = Servidor.Comandos.FindIndex(Function(C) C.Contains("FROM [dbo].[Prod_Serv_Lote]"))
        Assert.Matches("WHERE .*\[Ordem_Prod_Serv\] = @", Servidor.Comandos(Busca).Replace(vbCrLf, " "))
        Assert.Contains(CObj(5), Servidor.Valores(Busca).Values)
        Assert.Contains(CObj(6), Servidor.Valores(Servidor.Comandos.FindLastIndex(Function(C) C.Contains("FROM [dbo].[Prod_Serv_Lote]"))).Values)
    End Sub

End Class
