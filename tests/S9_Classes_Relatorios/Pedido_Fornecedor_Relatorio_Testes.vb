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

End Class
