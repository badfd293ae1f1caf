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
    ''' A statement line posted from the reconciliation is written reconciled: the statement read again (Confirmar again,
    ''' or the next statement holding it) pairs the line with that entry and offers nothing to post.
    ''' </summary>
    <Fact>
    Public Sub Linha_Lancada_Pela_Conciliacao_Casa_Com_O_Seu_Lancamento_Ao_Ler_O_Extrato_De_Novo()
        Dim Lancada As New Nexx_Lanca_Bancario_Tela With {.Ordem = 5, .Valor_Lancamento = 150.5D, .Numero_Documento = "123", .Consolidado = True, .Lancado = True}
        Dim Juntos = Classe_Nexxera.Casar({Lancada}, {New Nexx_Lanc_Bancario With {.Valor = 150.5D, .Numero_Documento = "123"}})

        Assert.Equal({5}, Juntos.Select(Function(L) L.Ordem))
    End Sub

End Class
