Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Conta_Caderno_Carta_Testes

    <Fact>
    Public Sub Carta_Vai_Ao_Cliente_Que_Deve_Com_Suas_Compras_Em_Aberto_E_O_Saldo()
        Dim Lancamentos = {New View_Financeiro_Contas_Busca_Conta_Caderno With {.Ordem_Cli_For = 7, .Tipo_Operacao = "S", .Data_Emissao = New Date(2026, 6, 1), .Descricao = "Pão", .Valor_Base = 50D, .Valor_Pago = 20D},
                           New View_Financeiro_Contas_Busca_Conta_Caderno With {.Ordem_Cli_For = 7, .Tipo_Operacao = "E", .Data_Emissao = New Date(2026, 6, 2), .Descricao = "Devolução", .Valor_Base = 5D},
                           New View_Financeiro_Contas_Busca_Conta_Caderno With {.Ordem_Cli_For = 8, .Tipo_Operacao = "S", .Data_Emissao = New Date(2026, 6, 1), .Descricao = "Leite", .Valor_Base = 10D, .Valor_Pago = 10D}}
        Dim Cartas = Classe_Financeiro_Conta_Caderno_Carta_Email.Montar_Cartas(Lancamentos, New Dictionary(Of Integer, String) From {{7, "1 - Ana"}, {8, "2 - Rui"}})
        Dim Carta = Assert.Single(Cartas)
        Assert.Equal("1 - Ana", Carta.Cliente)
        Assert.Equal(25D, Carta.Total)
        Assert.Equal("01/06/2026  Pão  30,00" & vbCrLf & "02/06/2026  Devolução  -5,00", Carta.Contas)
    End Sub

End Class
