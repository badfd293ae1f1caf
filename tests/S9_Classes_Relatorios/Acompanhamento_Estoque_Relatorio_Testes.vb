Imports JaltaRio_Funcoes
Imports S9_Ambiente.Enumerador
Imports S9_Classes
Imports Xunit

Public Class Acompanhamento_Estoque_Relatorio_Testes

    Private Shared Function Mov(Produto As Integer, Nome As String, Data As Date, Entrada_Saida As String, Tipo As [Enum], Quantidade As Decimal) As (Integer, String, String, Date, String, String, Decimal)
        Return (Produto, "P" & Produto, Nome, Data, Entrada_Saida, CStr(Ex_Enumeradores.Ler_Codigo(Tipo)), Quantidade)
    End Function

    Private Shared ReadOnly Movimentos As (Ordem_Prod_Serv As Integer, Codigo As String, Produto As String, Data As Date, Entrada_Saida As String, Tipo_Operacao As String, Quantidade As Decimal)() = {
        Mov(1, "ARAME", #4/20/2026#, "S", Operacao_Saida.Consignado, 10),
        Mov(1, "ARAME", #5/3/2026#, "E", Operacao_Entrada.Devolucao_Consignacao, 3),
        Mov(1, "ARAME", #5/4/2026#, "S", Operacao_Saida.Venda_Consignado, 2),
        Mov(1, "ARAME", #5/5/2026#, "S", Operacao_Saida.Envio_Manutencao, 1),
        Mov(1, "ARAME", #5/6/2026#, "S", Operacao_Saida.Venda, 7),
        Mov(1, "ARAME", #6/2/2026#, "S", Operacao_Saida.Consignado, 9),
        Mov(2, "BROCA", #5/8/2026#, "E", Operacao_Entrada.Consignado, 4),
        Mov(2, "BROCA", #5/9/2026#, "E", Operacao_Entrada.Compra_Consignado, 1)}

    <Fact>
    Public Sub Nossos_Em_Terceiros_Saldo_Antes_Remessas_Retornos_E_Saldo_Final()
        Dim Linha = Classe_Acompanhamento_Estoque_Relatorio.Acompanhamento(Movimentos, Tipo_Relatorio_Acompanhamento_Estoque.Em_Poder_De_Terceiros,
                                                                            #5/1/2026#, #5/31/2026#, Nothing, Classe_Acompanhamento_Estoque_Relatorio.Por_Nome).Single()
        Assert.Equal("ARAME", Linha.Produto)
        Assert.Equal({10D, 1D, 5D, 6D}, {Linha.Saldo_Inicial, Linha.Entradas, Linha.Saidas, Linha.Saldo_Final})
    End Sub

    <Fact>
    Public Sub De_Terceiros_Em_Nosso_Poder_E_Saldo_Menor_Que()
        Dim Lista = Classe_Acompanhamento_Estoque_Relatorio.Acompanhamento(Movimentos, Tipo_Relatorio_Acompanhamento_Estoque.De_Terceiros,
                                                                           #5/1/2026#, #5/31/2026#, Nothing, Classe_Acompanhamento_Estoque_Relatorio.Por_Codigo)
        Assert.Equal({"BROCA 3"}, Lista.Select(Function(L) L.Produto & " " & L.Saldo_Final))
        Assert.Empty(Classe_Acompanhamento_Estoque_Relatorio.Acompanhamento(Movimentos, Tipo_Relatorio_Acompanhamento_Estoque.De_Terceiros,
                                                                            #5/1/2026#, #5/31/2026#, 3D, Classe_Acompanhamento_Estoque_Relatorio.Por_Codigo))
    End Sub

End Class
