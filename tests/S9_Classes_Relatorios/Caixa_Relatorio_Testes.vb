Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Caixa_Relatorio_Testes

    Private Shared Function Recebimento(Dia As Integer, Tipo As Pagar_Receber, Dinheiro As Decimal, Troco As Decimal, Total As Decimal) As Financeiro_Formas_Recebimento_Pagamento_v2
        Return New Financeiro_Formas_Recebimento_Pagamento_v2 With {.Data = New Date(2026, 3, Dia, 10, 0, 0), .Pagar_Receber = Classe_Financeiro_Contas_Filtros_v2.Codigo(Tipo),
                                                                    .Dinheiro_Valor = Dinheiro, .Troco = Troco, .Valor_Total = Total}
    End Function

    <Fact>
    Public Sub Caixa_Parte_Do_Saldo_Anterior_E_Soma_O_Dinheiro_Sem_Troco_Por_Dia()
        Dim Recebimentos = {Recebimento(1, Pagar_Receber.Receber, 100D, 0D, 100D),
                            Recebimento(2, Pagar_Receber.Receber, 50D, 5D, 80D),
                            Recebimento(2, Pagar_Receber.Pagar, 20D, 0D, 20D),
                            Recebimento(3, Pagar_Receber.Receber, 10D, 0D, 10D)}
        Dim Saldo_Anterior As Decimal

        Dim Por_Dia = Classe_Caixa_Relatorio.Montar_Linhas(Recebimentos, New Date(2026, 3, 2), New Date(2026, 3, 4), True, Saldo_Anterior)

        Assert.Equal(100D, Saldo_Anterior)
        Assert.Equal({45D, 10D}, Por_Dia.Select(Function(L) L.Entradas))
        Assert.Equal({20D, 0D}, Por_Dia.Select(Function(L) L.Saidas))
        Assert.Equal({35D, 0D}, Por_Dia.Select(Function(L) L.Outros))
        Assert.Equal({125D, 135D}, Por_Dia.Select(Function(L) L.Saldo))

        Dim Cada_Um = Classe_Caixa_Relatorio.Montar_Linhas(Recebimentos, New Date(2026, 3, 2), New Date(2026, 3, 3), False, Saldo_Anterior)
        Assert.Equal({"Recebimento", "Pagamento"}, Cada_Um.Select(Function(L) L.Tipo))
        Assert.Equal({145D, 125D}, Cada_Um.Select(Function(L) L.Saldo))
    End Sub

    ''' <summary>The register typed is looked up among the registers of the branch chosen, again when the branch changes.</summary>
    <Fact>
    Public Sub Caixa_E_Procurado_Entre_Os_Da_Filial_Escolhida()
        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Relatorio As New Classe_Caixa_Relatorio
                Relatorio.Detalhe_Filial.Desabilita_Buscas = True
                Relatorio.Detalhe_Filial.Valor_Salvar = 1
                Relatorio.Detalhe_Caixa.Valor_Chave = "1"
                Relatorio.Detalhe_Filial.Valor_Salvar = 2
            End Sub)
        Dim Buscas = Enumerable.Range(0, Servidor.Comandos.Count).Where(Function(I) Servidor.Comandos(I).Contains("[dbo].[Caixas]")).ToList()
        Assert.Equal(2, Buscas.Count)
        Assert.All(Buscas, Sub(I) Assert.Contains("[Ordem_Filial] = ", Servidor.Comandos(I)))
        Assert.Contains(CObj(2), Servidor.Valores(Buscas(1)).Values)
    End Sub

    ''' <summary>The register's magnifier hands the branch on as a number (CInt of the code shown): 1 is the branch "001" too.</summary>
    <Fact>
    Public Sub Filial_Dada_Como_Numero_E_Procurada_Sem_Os_Zeros_A_Esquerda()
        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(Sub()
                                                                Dim Relatorio As New Classe_Caixa_Relatorio
                                                                Relatorio.Detalhe_Filial.Valor_Chave = CInt("001")
                                                            End Sub)
        Dim Indice = Servidor.Comandos.FindIndex(Function(C) C.Contains("[dbo].[Filiais]"))
        Assert.Contains("(REPLACE(LTRIM(REPLACE([Extent1].[Codigo], N'0', N' ')), N' ', N'0')) = @p__linq__0", Servidor.Comandos(Indice))
        Assert.Equal("1", Servidor.Valores(Indice)("@p__linq__0"))
    End Sub

End Class
