Imports S9_Ambiente.Enumerador.Relatorios
Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Lancamentos_Bancarios_Relatorios_Testes

    <Fact>
    Public Sub Lancamentos_Ou_Cheques_Do_Periodo_Pela_Consolidacao_Com_Credito_E_Debito_Apartados()
        Dim Lancamentos = {New View_Financeiro_Contas_Bancarias_Lancamentos With {.Nome_Conta_Bancaria = "B", .Data_Emissao = #3/2/2026#, .Valor = 100D, .Credito_Debito = "0", .Consolidado = True, .Numero_Documento = "DOC"},
                           New View_Financeiro_Contas_Bancarias_Lancamentos With {.Nome_Conta_Bancaria = "A", .Data_Emissao = #3/3/2026#, .Valor = 40D, .Credito_Debito = "1", .Cheque_Numero = "000123"},
                           New View_Financeiro_Contas_Bancarias_Lancamentos With {.Nome_Conta_Bancaria = "A", .Data_Emissao = #4/1/2026#, .Valor = 10D, .Credito_Debito = "0"}}

        Dim Periodo = Classe_Lanc_Banc_Relatorio.Escolher(Lancamentos, Tipo_Relatorios_Contas.Lancamento, #3/1/2026#, #3/31/2026#, True, True, False)
        Assert.Equal({"DOC", "000123"}, Periodo.Select(Function(L) L.Documento))
        Assert.Equal({100D, 0D}, Periodo.Select(Function(L) L.Credito))
        Assert.Equal({0D, 40D}, Periodo.Select(Function(L) L.Debito))

        Assert.Equal({"000123"}, Classe_Lanc_Banc_Relatorio.Escolher(Lancamentos, Tipo_Relatorios_Contas.Cheques, Nothing, Nothing, True, True, False).Select(Function(L) L.Documento))
        Assert.Equal({"A", "A"}, Classe_Lanc_Banc_Relatorio.Escolher(Lancamentos, Tipo_Relatorios_Contas.Lancamento, Nothing, Nothing, False, True, True).Select(Function(L) L.Conta))
    End Sub

    <Fact>
    Public Sub Numero_Do_Cheque_Do_Lancamento_Chega_Ao_Relatorio_De_Cheques()
        ' The entry keeps the number of its cheque and the entries view the report reads gives it.
        Assert.Matches("create table \[dbo\]\.\[Financeiro_Contas_Bancarias_Lancamentos\] \([^;]*\[Cheque_Numero\]", Sem_Servidor.Esquema)
        Dim Visao = S9DbContext.Visoes.Single(Function(V) V.StartsWith("CREATE VIEW View_Financeiro_Contas_Bancarias_Lancamentos "))
        Assert.Matches("\bL\.Cheque_Numero,", Visao)
    End Sub

End Class
