Imports S9_Ambiente.Enumerador.Relatorios
Imports S9_Classes
Imports Xunit

Public Class Entradas_Saidas_Relatorio_Testes

    ''' <summary>The fiscal tab's choices keep the movements with or without a coupon, a printed note, a note model, the stock or the finance effected.</summary>
    <Fact>
    Public Sub Aba_Fiscal_Filtra_Cupom_Nota_Estoque_E_Financeiro()
        Dim Movimentos = {New S9_Classe_Dados.Movimento With {.Ordem = 1, .Efetivado_Estoque = True, .Efetivado_Financeiro = True},
                          New S9_Classe_Dados.Movimento With {.Ordem = 2, .Modelo_Nota = "55", .Efetivado_Estoque = True},
                          New S9_Classe_Dados.Movimento With {.Ordem = 3}}.AsQueryable()
        Dim Documentos = {New S9_Classe_Dados.Movimento_Documentos_Fiscais With {.Ordem_Movimento = 1, .Modelo = "65", .Numero = "10"},
                          New S9_Classe_Dados.Movimento_Documentos_Fiscais With {.Ordem_Movimento = 2, .Modelo = "55", .Numero = "7"},
                          New S9_Classe_Dados.Movimento_Documentos_Fiscais With {.Ordem_Movimento = 3, .Modelo = "55", .Numero = "8", .Documento_Cancelado = True}}.AsQueryable()
        Dim Relatorio As New Classe_Entradas_Saidas_Relatorio(Tipo_Relatorio_Movimento_Tipo_Movimento.Saida)
        Dim Ordens = Function() Relatorio.Filtrar_Fiscais(Movimentos, Documentos).Select(Function(M) M.Ordem).ToArray()

        Assert.Equal({1, 2, 3}, Ordens())
        Relatorio.Cupom_Fiscal = 1
        Assert.Equal({1}, Ordens())
        Relatorio.Cupom_Fiscal = 0
        Relatorio.Notas_Impressas = 2
        Assert.Equal({1, 3}, Ordens())
        Relatorio.Estoque = 1
        Relatorio.Financeiro = 2
        Assert.Empty(Ordens())
        Relatorio.Notas_Impressas = 1
        Assert.Equal({2}, Ordens())
    End Sub

    ''' <summary>The period is compared with the date chosen: the movement's, or the day its stock was effected.</summary>
    <Fact>
    Public Sub Periodo_Compara_A_Data_Escolhida()
        Dim Consulta = Function(Considerar As String) Consultas_Traduzidas_Testes.Comandos(
            Sub()
                Dim Relatorio As New Classe_Entradas_Saidas_Relatorio(Tipo_Relatorio_Movimento_Tipo_Movimento.Saida) With {.Considerar_Data_Saida = Considerar}
                Relatorio.Detalhe_Filial.Desabilita_Buscas = True
                Relatorio.Detalhe_Filial.Valor_Salvar = 3
                Relatorio.Pesquisar_Movimento_Entrada_Saida()
            End Sub).Single(Function(C) C.Contains("FROM [dbo].[Movimento]"))

        Dim Pelo_Movimento = Consulta("Data do movimento")
        Assert.Contains("[Extent1].[Data] >= @p__linq__", Pelo_Movimento)
        Assert.DoesNotContain("[Data_Passou_Efetivacao_Estoque] >=", Pelo_Movimento)
        Assert.Contains("[Extent1].[Data_Passou_Efetivacao_Estoque] >= @p__linq__", Consulta("Efetivação do estoque"))
    End Sub

End Class
