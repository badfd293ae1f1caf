Imports S9_Classes
Imports Xunit

Public Class Pedido_Fornecedor_Relatorio_Testes

    <Fact>
    Public Sub Codigo_Do_Fornecedor_Substitui_O_Do_Produto_Quando_Existe()
        Dim Codigos = {"F-1", "", Nothing, "F-4", "", ""}
        Assert.Equal({"F-1", "100", "F-4", "100"}, {Classe_Pedido_Fornecedor_Relatorio.Codigo_Impresso("100", Codigos, 1),
                                                     Classe_Pedido_Fornecedor_Relatorio.Codigo_Impresso("100", Codigos, 2),
                                                     Classe_Pedido_Fornecedor_Relatorio.Codigo_Impresso("100", Codigos, 4),
                                                     Classe_Pedido_Fornecedor_Relatorio.Codigo_Impresso("100", Codigos, 0)})
    End Sub

    ''' <summary>
    ''' A purchase order typed or confirmed (its stock effected) and not received is among the supplier's open orders: only
    ''' an order undone (received) is left out.
    ''' </summary>
    <Fact>
    Public Sub Pedido_Confirmado_E_Nao_Recebido_Segue_Aberto_Do_Fornecedor()
        Dim Consultas = Consultas_Traduzidas_Testes.Comandos(
            Sub()
                Dim Relatorio As New Classe_Pedido_Fornecedor_Relatorio()
                Relatorio.Detalhe_Fornecedor.Valor_Salvar = 4
                Relatorio.Pesquisar_Pedido_Fornecedor()
            End Sub)
        Dim Lidos = Consultas.Single(Function(C) C.Contains("[Cod_Fornec1]"))
        Dim Filtro = Lidos.Substring(Lidos.IndexOf("WHERE"))
        Assert.Contains("[Desefetivado]", Filtro)
        Assert.DoesNotContain("[Estoque_Efetivado]", Filtro)
    End Sub

End Class
