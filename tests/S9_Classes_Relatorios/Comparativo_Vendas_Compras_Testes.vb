Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Comparativo_Vendas_Compras_Testes

    <Fact>
    Public Sub Compras_E_Vendas_Somam_Por_Mes_Na_Ordem_Dos_Meses()
        Dim Movimentos = {New Movimento With {.Data = New Date(2026, 2, 3), .Entrada_Saida = "S", .Preco_Final_Somado = 10D},
                          New Movimento With {.Data = New Date(2026, 1, 9), .Entrada_Saida = "E", .Tipo_Operacao = Classe_Ultima_Compra_Relatorio.Tipos_Compra(0), .Preco_Final_Somado = 30D},
                          New Movimento With {.Data = New Date(2026, 1, 12), .Entrada_Saida = "E", .Tipo_Operacao = "DEV", .Preco_Final_Somado = 10D},
                          New Movimento With {.Data = New Date(2026, 1, 20), .Entrada_Saida = "S", .Preco_Final_Somado = 5D},
                          New Movimento With {.Data = New Date(2026, 2, 28), .Entrada_Saida = "S", .Preco_Final_Somado = 7D}}

        Dim Meses = Classe_Relatorio_Comparativo_Vendas_Compras.Totalizar(Movimentos, "E", "S")

        Assert.Equal({1, 2}, Meses.Select(Function(M) M.Mes))
        Assert.Equal({30D, 0D}, Meses.Select(Function(M) M.Valor_Entrada))
        Assert.Equal({5D, 17D}, Meses.Select(Function(M) M.Valor_Saida))
    End Sub

    ''' <summary>
    ''' The month and year chosen on the chart's lists (March, by the name the month list shows, and a past year of the year
    ''' list) start the months the chart reads: from 1 March to the end of October of that year.
    ''' </summary>
    <Fact>
    Public Sub Grafico_Le_Os_Meses_Do_Mes_E_Do_Ano_Escolhidos()
        Const Tela = "Tela_Rel_Comparativo_Vendas_Compras"
        Dim Ano = New S9_Recursos.Lista_Anos().Last()
        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Relatorio As New Classe_Relatorio_Comparativo_Vendas_Compras
                Dim Caminho = Function(Combo As String, Atributo As String) Campos_Ligados_Testes.Caminho(Tela, Combo, Atributo)
                Campos_Ligados_Testes.Escolher(Relatorio, CType(Campos_Ligados_Testes.Ler(Relatorio, Caminho("cboMes", "ItemsSource")), IEnumerable), Tela, "cboMes", "Março")
                Campos_Ligados_Testes.Escrever(Relatorio, Caminho("cboAno", "SelectedValue"), Ano)
                Relatorio.Detalhe_Filial.Desabilita_Buscas = True
                Relatorio.Detalhe_Filial.Valor_Salvar = 3
                Relatorio.Gerar_Grafico()
            End Sub)
        Dim Consulta = Servidor.Comandos.FindIndex(Function(C) C.Contains("FROM [dbo].[Movimento]"))
        Assert.Equal({New Date(Ano, 3, 1), New Date(Ano, 11, 1)}, Servidor.Valores(Consulta).Values.OfType(Of Date)().OrderBy(Function(D) D))
    End Sub

End Class
