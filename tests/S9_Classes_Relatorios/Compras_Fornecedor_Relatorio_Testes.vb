Imports S9_Classes
Imports Xunit

Public Class Compras_Fornecedor_Relatorio_Testes

    <Fact>
    Public Sub Compras_Somadas_Por_Fornecedor()
        Dim Compras = {New Linha_Compra_Fornecedor With {.Fornecedor = "2 - Beta", .Quantidade = 1, .Total = 50D},
                       New Linha_Compra_Fornecedor With {.Fornecedor = "1 - Alfa", .Quantidade = 1, .Total = 30D},
                       New Linha_Compra_Fornecedor With {.Fornecedor = "2 - Beta", .Quantidade = 1, .Total = 20D}}
        Dim Linhas = Classe_Compras_Por_Fornecedor_Relatorio.Por_Fornecedor(Compras)
        Assert.Equal({"1 - Alfa", "2 - Beta"}, Linhas.Select(Function(L) L.Fornecedor))
        Assert.Equal({1, 2}, Linhas.Select(Function(L) L.Quantidade))
        Assert.Equal({30D, 70D}, Linhas.Select(Function(L) L.Total))
    End Sub

    ''' <summary>Both purchase reports read the entries of a purchase operation only: a customer's return (DEV) or a transfer is no purchase.</summary>
    <Fact>
    Public Sub Compras_E_Ultima_Compra_Leem_So_Operacoes_De_Compra()
        Dim Comandos = Consultas_Traduzidas_Testes.Comandos(Sub()
                                                                 Call New Classe_Compras_Por_Fornecedor_Relatorio With {.Data_Inicial = #3/1/2026#, .Data_Final = #3/31/2026#}.Pesquisar_Compras()
                                                                 Dim Ultima As New Classe_Ultima_Compra_Relatorio
                                                                 Ultima.Detalhe_Filial.Valor_Salvar = 1
                                                                 Ultima.Pesquisar_Ultimas_Compras().Wait()
                                                             End Sub)
        Dim Compras = Comandos.Where(Function(C) C.Contains("[Movimento]")).ToList()
        Assert.Equal(2, Compras.Count)
        Assert.All(Compras, Sub(C) Assert.Contains("[Tipo_Operacao] IN (N'11', N'9')", C))
    End Sub

End Class
