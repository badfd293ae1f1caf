Imports S9_Classes
Imports Xunit

Public Class Conciliacao_Bancaria_Testes

    Private Shared Function Linha_E(Data As String, Centavos As String, Sinal As Char, Historico As String, Documento As String) As String
        Return "0010001300001E".PadRight(142) & Data & Centavos.PadLeft(18, "0"c) & Sinal & "000".PadRight(7) & Historico.PadRight(25) & Documento.PadRight(39)
    End Function

    <Fact>
    Public Sub Linha_Do_Extrato_Casa_Com_O_Lancamento_Gravado_E_A_Que_Sobra_Fica_Para_Lancar()
        Dim Extrato = Classe_Nexxera.Ler_Linhas({"00100000         2".PadRight(240),
                                                 Linha_E("05032026", "15050", "C"c, "DEPOSITO", "123"),
                                                 Linha_E("06032026", "2000", "D"c, "TARIFA", "")})
        Assert.Equal(2, Extrato.Count)
        Assert.Equal(150.5D, Extrato(0).Valor)
        Assert.Equal(-20D, Extrato(1).Valor)
        Assert.Equal(#3/5/2026#, Extrato(0).Data_Lancamento.Value)

        Dim Gravado As New Nexx_Lanca_Bancario_Tela With {.Ordem = 9, .Valor_Lancamento = 150.5D, .Numero_Documento = "123", .Lancado = True}
        Dim Juntos = Classe_Nexxera.Casar({Gravado}, Extrato)

        Assert.True(Gravado.Consolidado)
        Assert.Equal(2, Juntos.Count)
        Assert.False(Juntos(1).Lancado)
        Assert.Equal("TARIFA", Juntos(1).Descricao)
    End Sub

    ''' <summary>A second statement's line pairs with the entry still open, not with the one the first statement reconciled.</summary>
    <Fact>
    Public Sub Segundo_Extrato_Casa_Com_O_Lancamento_Ainda_Nao_Conciliado()
        Dim Conciliado As New Nexx_Lanca_Bancario_Tela With {.Ordem = 1, .Valor_Lancamento = 100D, .Consolidado = True, .Lancado = True}
        Dim Aberto As New Nexx_Lanca_Bancario_Tela With {.Ordem = 2, .Valor_Lancamento = 100D, .Lancado = True}
        Dim Juntos = Classe_Nexxera.Casar({Conciliado, Aberto}, {New Nexx_Lanc_Bancario With {.Data_Lancamento = #12/20/2026#, .Valor = 100D}})

        Assert.True(Aberto.Consolidado)
        Assert.Equal({1, 2}, Juntos.Select(Function(L) L.Ordem))
    End Sub

    ''' <summary>
    ''' Statement A (TARIFA PACOTE -20,00 with no document, DEPOSITO 300,00 doc 777) posted on 10/03, within statement B
    ''' (TARIFA PACOTE -20,00, PIX 80,00 doc 888, up to 12/03): B's fee is a new line, offered with the PIX, not paired
    ''' with A's fee; once B is posted too, A read again (Confirmar again, or the file again) and B read again pair their
    ''' lines with the entries posted from them and offer nothing, so nothing is written twice.
    ''' </summary>
    <Fact>
    Public Sub Linhas_Lancadas_Casam_Com_O_Seu_Extrato_E_Nao_Com_O_Seguinte()
        Dim Lancado = Function(Ordem As Integer, Data As Date, Valor As Decimal, Documento As String) New Nexx_Lanca_Bancario_Tela With {
                          .Ordem = Ordem, .Data_Lancamento = Data, .Valor_Lancamento = Valor, .Numero_Documento = Documento, .Consolidado = True, .Lancado = True, .Tela_Origem = Classe_Financeiro_Contas_Filtros_v2.Codigo(S9_Ambiente.Enumerador.Financeiro.Tela_De_Origem.Nexxera)}
        Dim A = Classe_Nexxera.Ler_Linhas({Linha_E("02032026", "2000", "D"c, "TARIFA PACOTE", ""), Linha_E("04032026", "30000", "C"c, "DEPOSITO", "777")})
        Dim B = Classe_Nexxera.Ler_Linhas({Linha_E("09032026", "2000", "D"c, "TARIFA PACOTE", ""), Linha_E("12032026", "8000", "C"c, "PIX", "888")})
        Dim A_Lancar = Function(Gravados As IEnumerable(Of Nexx_Lanca_Bancario_Tela), Extrato As IEnumerable(Of Nexx_Lanc_Bancario)) _
                           Classe_Nexxera.Casar(Gravados, Extrato).Where(Function(L) Not L.Lancado).Select(Function(L) L.Descricao)
        Dim De_A = {Lancado(1, #3/10/2026#, -20D, ""), Lancado(2, #3/10/2026#, 300D, "777")}

        Assert.Equal({"TARIFA PACOTE", "PIX"}, A_Lancar(De_A, B))
        Dim Todos = De_A.Concat({Lancado(3, #3/15/2026#, -20D, ""), Lancado(4, #3/15/2026#, 80D, "888")}).ToList()
        Assert.Empty(A_Lancar(Todos, A))
        Assert.Empty(A_Lancar(Todos, B))
    End Sub

    ''' <summary>
    ''' Entries recorded by hand, dated inside statement C (TARIFA -35,00 on 20/03, DEPOSITO 120,00 doc 555, PAGTO BOLETO
    ''' -45,00, to 22/03), one with a document the line lacks, one lacking the line's: C read twice pairs all three both
    ''' times and offers nothing to post.
    ''' </summary>
    <Fact>
    Public Sub Extrato_Lido_De_Novo_Casa_Com_Os_Lancamentos_Feitos_A_Mao()
        Dim Gravados = {New Nexx_Lanca_Bancario_Tela With {.Ordem = 1, .Data_Lancamento = #3/20/2026#, .Valor_Lancamento = -35D, .Lancado = True},
                        New Nexx_Lanca_Bancario_Tela With {.Ordem = 2, .Data_Lancamento = #3/21/2026#, .Valor_Lancamento = 120D, .Lancado = True},
                        New Nexx_Lanca_Bancario_Tela With {.Ordem = 3, .Data_Lancamento = #3/21/2026#, .Valor_Lancamento = -45D, .Numero_Documento = "X1", .Lancado = True}}
        Dim C = Classe_Nexxera.Ler_Linhas({Linha_E("20032026", "3500", "D"c, "TARIFA", ""), Linha_E("21032026", "12000", "C"c, "DEPOSITO", "555"),
                                           Linha_E("22032026", "4500", "D"c, "PAGTO BOLETO", "")})
        For Each Leitura In {1, 2}
            Assert.Equal({1, 2, 3}, Classe_Nexxera.Casar(Gravados, C).Select(Function(L) L.Ordem))
        Next
        Assert.All(Gravados, Sub(G) Assert.True(G.Consolidado))
    End Sub

End Class
