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

    ''' <summary>
    ''' The letters take the entries bought in the period chosen, of the customers whose account closes on the day chosen;
    ''' with e-mail settings chosen, the question before sending counts the letters whose customer has an e-mail.
    ''' </summary>
    <Fact>
    Public Sub Cartas_Do_Periodo_E_Do_Dia_De_Fechamento_Contam_Os_Emails_A_Enviar()
        Dim Aberta = Classe_Financeiro_Contas_Filtros_v2.Codigo(S9_Ambiente.Enumerador.Financeiro.Situacao_Conta.Em_Aberto)
        Dim Linhas As New Dictionary(Of String, IEnumerable) From {
            {"View_Financeiro_Contas_Busca_Conta_Caderno", {New View_Financeiro_Contas_Busca_Conta_Caderno With {.Ordem_Cli_For = 7, .Tipo_Operacao = "S", .Valor_Base = 30D, .Situacao = Aberta},
                                                            New View_Financeiro_Contas_Busca_Conta_Caderno With {.Ordem_Cli_For = 8, .Tipo_Operacao = "S", .Valor_Base = 10D, .Situacao = Aberta}}},
            {"Cli_For", {New Cli_For With {.Ordem = 7, .Codigo = "1", .Nome = "Ana", .Conta_Fecha_Dia = 10}, New Cli_For With {.Ordem = 8, .Codigo = "2", .Nome = "Rui", .Conta_Fecha_Dia = 20}}},
            {"Cli_For_Contatos", {New Cli_For_Contatos With {.Ordem_Cli_For = 7, .Email = "ana@loja.com"}}}}
        Dim Carta As Classe_Financeiro_Conta_Caderno_Carta_Email = Nothing, Emails = -1
        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(Sub()
                                                                Carta = New Classe_Financeiro_Conta_Caderno_Carta_Email With {
                                                                    .Data_Compras_De = New Date(2026, 6, 1), .Data_Compras_Ate = New Date(2026, 6, 30),
                                                                    .Somente_Dia_Fechamento = True, .Dia_Fechamento_Conta = 10, .Ordem_Configuracao_Email = 1}
                                                                AddHandler Carta.Confirma_Envio_Emails, Sub(Pergunta)
                                                                                                            Emails = Pergunta.Qtde
                                                                                                            Pergunta.Cancelar = True
                                                                                                        End Sub
                                                                Carta.Inicia_Selecao_Contas_Email_Carta()
                                                            End Sub, Linhas)
        Assert.Equal("1 - Ana", Assert.Single(Carta.Cartas).Cliente)
        Assert.Equal(1, Emails)
        Assert.Contains("[Data_Emissao] <", Servidor.Comandos.First(Function(C) C.Contains("[View_Financeiro_Contas_Busca_Conta_Caderno]")))
    End Sub

End Class
