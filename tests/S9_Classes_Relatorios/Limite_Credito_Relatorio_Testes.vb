Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Limite_Credito_Relatorio_Testes

    Private Shared Function Codigo(Valor As System.Enum) As String
        Return Classe_Financeiro_Contas_Filtros_v2.Codigo(Valor)
    End Function

    <Fact>
    Public Sub Credito_Usado_E_Disponivel_Por_Cliente()
        Dim Receber = Codigo(Pagar_Receber.Receber), Aberto = Codigo(Situacao_Conta.Em_Aberto)
        Dim Conta = Function(Cliente As Integer, Tipo As System.Enum, Situacao As String, Emissao As Date, Valor As Decimal, Pago As Decimal) _
                        New Financeiro_Contas With {.Ordem_Cli_For = Cliente, .Pagar_Receber = Receber, .Situacao = Situacao, .Tipo = Codigo(Tipo),
                                                    .Data_Emissao = Emissao, .Valor_Total = Valor, .Valor_Pago = Pago}
        Dim Contas = {Conta(10, Tipos_Conta.Carne, Aberto, #3/5/2026#, 300D, 100D),
                      Conta(10, Tipos_Conta.Cheque_Pre, Aberto, #3/6/2026#, 150D, 0D),
                      Conta(10, Tipos_Conta.Carne, Codigo(Situacao_Conta.Efetivada), #3/7/2026#, 500D, 500D),
                      Conta(10, Tipos_Conta.Carne, Aberto, #2/20/2026#, 80D, 0D),
                      Conta(20, Tipos_Conta.Boleto, Aberto, #3/9/2026#, 700D, 0D),
                      Conta(30, Tipos_Conta.Boleto, Aberto, #3/9/2026#, 50D, 0D)}.AsQueryable()
        Dim Clientes = {New Cli_For With {.Ordem = 10, .Nome = "Bia", .Limite_Credito = 1000D},
                        New Cli_For With {.Ordem = 20, .Nome = "Ana", .Limite_Credito = 500D},
                        New Cli_For With {.Ordem = 30, .Nome = "Caio"}}.AsQueryable()
        Dim Limite As New Classe_Cli_For_Limite_Credito_Relatorio With {.Data_Escolhida = "Personalizado", .Data_Inicio = #3/1/2026#, .Data_Fim = #3/31/2026#, .Ordenacao = "Credito Mais Usado"}

        Dim Linhas = Limite.Montar_Linhas(Clientes, Contas)
        Assert.Equal({"Ana", "Bia"}, Linhas.Select(Function(L) L.Nome).ToArray())
        Assert.Equal({700D, 200D}, Linhas.Select(Function(L) L.Contas_Receber).ToArray())
        Assert.Equal({0D, 150D}, Linhas.Select(Function(L) L.Cheques).ToArray())
        Assert.Equal({-200D, 650D}, Linhas.Select(Function(L) L.Disponivel).ToArray())
    End Sub

    <Fact>
    Public Sub Periodo_Personalizado_Exige_As_Datas()
        Dim Limite As New Classe_Cli_For_Limite_Credito_Relatorio With {.Data_Escolhida = "Personalizado", .Data_Inicio = #3/1/2026#}
        Assert.True(Limite.Habilitar_Data_1)
        Assert.Equal("Data Final", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Limite.Validar_Periodo()).Nome_Campo)
        Limite.Data_Escolhida = "Toda Periodo"
        Assert.False(Limite.Data_Inicio.HasValue)
        Limite.Validar_Periodo()
    End Sub

End Class
