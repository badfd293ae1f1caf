Imports S9_Ambiente.Enumerador.Relatorios
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Vendas_Relatorio_Testes

    <Fact>
    Public Sub Vendas_Por_Tipo_Recusam_Filial_Digitada_Que_Nao_Existe()
        Dim Relatorio As New Classe_Vendas_Relatorio(Tipo_Relatorio_Venda_Compra.Vendas) With {.Data_Inicial = #2026-12-01#, .Data_Final = #2026-12-18#}
        Relatorio.Detalhe_Filial.Desabilita_Buscas = True
        Relatorio.Detalhe_Filial.Valor_Chave = "77"
        Assert.Equal("Filial", Assert.Throws(Of Campo_Incorreto)(Sub() Relatorio.Pesquisar_Vendas()).Nome_Campo)
    End Sub

    ''' <summary>The synthetic kind adds up each product of each operation; the order chosen applies under each operation.</summary>
    <Fact>
    Public Sub Tipo_Sintetico_Soma_Cada_Produto_Da_Operacao_Na_Ordem_Escolhida()
        Dim Item = Function(Operacao As String, Codigo As String, Total As Decimal) New Linha_Venda_Relatorio With {
                       .Operacao = Operacao, .Codigo = Codigo, .Produto = "P" & Codigo, .Quantidade = 1D, .Total = Total, .Data = #3/1/2026#}
        Dim Itens = {Item("VENDA", "1", 10D), Item("VENDA", "2", 50D), Item("VENDA", "1", 15D), Item("DAV", "1", 5D)}
        Dim Relatorio As New Classe_Vendas_Relatorio(Tipo_Relatorio_Venda_Compra.Vendas) With {.Tipo = "Sintético", .Ordem = "Total"}

        Dim Linhas = Relatorio.Montar_Linhas(Itens)

        Assert.Equal({"DAV|1|5", "VENDA|2|50", "VENDA|1|25"}, Linhas.Select(Function(L) L.Operacao & "|" & L.Codigo & "|" & L.Total.ToString("0")))
    End Sub

End Class
