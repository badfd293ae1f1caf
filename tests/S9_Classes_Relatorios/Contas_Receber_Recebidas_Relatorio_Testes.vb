Imports S9_Ambiente.Enumerador.Relatorios
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Contas_Receber_Recebidas_Relatorio_Testes

    <Fact>
    Public Async Function Detalhado_De_Cada_Conta_Sem_Filial_Pede_A_Filial() As Task
        Dim Controlador As New Classe_Contas_Receber_Recebidas_Relatorios(Tipo_Relatorios_Contas.Detalhado)
        Controlador.Inicializar()

        Dim Erro = Await Assert.ThrowsAsync(Of Campo_Obrigatorio_Branco)(Function() Controlador.Pesquisar_Contas())

        Assert.Equal("Filial", Erro.Nome_Campo)
    End Function

    ''' <summary>The customers come by code or name and each one's accounts by the order chosen (the period's date by default).</summary>
    <Fact>
    Public Sub Contas_Saem_Na_Ordem_De_Clientes_E_Contas_Escolhida()
        Dim Conta = Function(Codigo As String, Nome As String, Data As Date, Valor As Decimal) New Linha_Conta_Receber_Recebida With {
                        .Cliente = Codigo & " - " & Nome, .Codigo_Cliente = Codigo, .Nome_Cliente = Nome, .Vencimento = Data, .Valor = Valor}
        Dim Contas = {Conta("1", "Zélia", #3/10/2026#, 10D), Conta("2", "Abel", #3/20/2026#, 30D), Conta("2", "Abel", #3/5/2026#, 20D), Conta("1", "Zélia", #3/1/2026#, 50D)}
        Dim Controlador As New Classe_Contas_Receber_Recebidas_Relatorios(Tipo_Relatorios_Contas.Contas_A_Receber)
        Dim Vencimento As Func(Of Linha_Conta_Receber_Recebida, Date?) = Function(L) L.Vencimento

        Assert.Equal({50D, 10D, 20D, 30D}, Controlador.Ordenar(Contas, Vencimento).Select(Function(L) L.Valor))

        Controlador.Ordem_Clientes = "Nome"
        Controlador.Ordenacao = "Valor"
        Assert.Equal({30D, 20D, 50D, 10D}, Controlador.Ordenar(Contas, Vencimento).Select(Function(L) L.Valor))
    End Sub

End Class
