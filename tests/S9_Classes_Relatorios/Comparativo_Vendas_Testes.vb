Imports S9_Classes
Imports Xunit

Public Class Comparativo_Vendas_Testes

    Private Shared Function Filial(Codigo As String, Valor As Decimal) As Item_Relatorio_Comparativo_Vendas
        Return New Item_Relatorio_Comparativo_Vendas With {.Codigo = Codigo, .Nome = "F" & Codigo, .Quantidade = 1, .Valor_Vendido = Valor}
    End Function

    <Fact>
    Public Sub Grafico_Tem_As_Maiores_Filiais_E_As_Outras_Somadas_Na_Ultima_Fatia()
        Dim Vendas = {Filial("1", 100D), Filial("2", 400D), Filial("3", 300D), Filial("4", 200D)}

        Dim Fatias = Classe_Relatorio_Comparativo_Vendas.Fatias(Vendas, 3)

        Assert.Equal({"F2", "F3", "Outras"}, Fatias.Select(Function(F) F.Nome))
        Assert.Equal({400D, 300D, 300D}, Fatias.Select(Function(F) F.Valor_Vendido))
        Assert.Equal({40D, 30D, 30D}, Fatias.Select(Function(F) F.Percentual))
        Assert.Equal(2, Fatias(2).Quantidade)
        Assert.Equal(4, Classe_Relatorio_Comparativo_Vendas.Fatias(Vendas, 4).Count)
    End Sub

    <Fact>
    Public Sub Codigos_Das_Filiais_Sao_Lidos_Uma_Vez_Na_Ordem_Digitada()
        Assert.Equal({"3", "1", "12"}, Classe_Relatorio_Comparativo_Vendas.Codigos("3, 1;12 3" & vbCrLf & "1"))
    End Sub

End Class
