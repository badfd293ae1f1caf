Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Cobranca_Manutencao_Testes

    <Fact>
    Public Sub Resumo_Conta_Cada_Conta_Uma_Vez_Com_Seus_Clientes_Total_E_Vencimento_Mais_Antigo()
        Dim Cobranca As New Classe_Cobranca_Manutencao
        Dim Passo = Function(Conta As Integer, Cliente As Integer, Valor As Decimal, Vencimento As Date) New View_Financeiro_Cobranca_Passos With {
            .Ordem_Conta_Pagar = Conta, .Ordem_Filial_Conta_Pagar = 1, .Tipo_Conta_Pagar = "1", .Ordem_Cli_For = Cliente, .Valor_Base = Valor, .Data_Vencimento = Vencimento}
        ' The account 10 is in its second step: it counts once.
        Cobranca.Gera_Resumo_Contas_Selecionadas({Passo(10, 7, 100D, #3/10/2026#), Passo(10, 7, 100D, #3/10/2026#), Passo(11, 7, 50D, #2/1/2026#), Passo(12, 8, 25.5D, #4/5/2026#)}).Wait()

        Assert.Equal(3, Cobranca.Resumo.Quantidade)
        Assert.Equal(2, Cobranca.Resumo.Clientes)
        Assert.Equal(175.5D, Cobranca.Resumo.Valor_Total)
        Assert.Equal(New Date?(#2/1/2026#), Cobranca.Resumo.Vencimento_Mais_Antigo)
    End Sub

    ''' <summary>
    ''' The grouped collection search with a note number typed (where the screen binds it) reads only the steps of the accounts
    ''' made by the settlement of a movement with a note of that number.
    ''' </summary>
    <Fact>
    Public Sub Cobranca_Agrupada_Filtra_Pelo_Numero_Da_Nota()
        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Busca As New Classe_Financeiro_Cobranca_Busca_Agrupada_v2
                Campos_Ligados_Testes.Escrever(Busca, Campos_Ligados_Testes.Caminho("Tela_Busca_Cobranca_Agrupado", "Nota", "Text"), "4567")
                Busca.Buscar_Informacoes().Wait()
            End Sub)
        Dim Consulta = Servidor.Comandos.FindIndex(Function(C) C.Contains("FROM [dbo].[View_Financeiro_Cobranca_Passos]"))
        Assert.Contains("[dbo].[Movimento_Documentos_Fiscais]", Servidor.Comandos(Consulta))
        Assert.Contains("[dbo].[Financeiro_Formas_Recebimento_Pagamento_v2]", Servidor.Comandos(Consulta))
        Assert.Contains("4567", Servidor.Valores(Consulta).Values)
    End Sub

End Class
