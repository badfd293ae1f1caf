Imports S9_Ambiente.Enumerador.Relatorios
Imports S9_Classes
Imports Xunit

Public Class Produtos_Reservados_Fiscal_Relatorios_Testes

    <Fact>
    Public Sub Produtos_Reservados_Sintetico_Soma_Quantidade_E_Valor_Por_Produto()
        Dim Relatorio As New Classe_Produtos_Reservados_Relatorio With {.Tipo_Relatorio = Tipo_Relatorios_Contas.Sintetico}
        Relatorio.Itens = New List(Of Linha_Produto_Reservado) From {
            New Linha_Produto_Reservado With {.Codigo = "2", .Produto = "MESA", .Quantidade = 1D, .Valor = 300D, .Sequencia = 10},
            New Linha_Produto_Reservado With {.Codigo = "1", .Produto = "CADEIRA", .Quantidade = 4D, .Valor = 200D, .Sequencia = 10},
            New Linha_Produto_Reservado With {.Codigo = "2", .Produto = "MESA", .Quantidade = 2D, .Valor = 580D, .Sequencia = 11}}

        Dim Linhas = Relatorio.Monta_Query_Sub()

        Assert.Equal({"CADEIRA", "MESA"}, Linhas.Select(Function(L) L.Produto))
        Assert.Equal({4D, 3D}, Linhas.Select(Function(L) L.Quantidade))
        Assert.Equal({200D, 880D}, Linhas.Select(Function(L) L.Valor))
        Relatorio.Tipo_Relatorio = Tipo_Relatorios_Contas.Analitico
        Assert.Equal(3, Relatorio.Monta_Query_Sub().Count)
    End Sub

End Class
