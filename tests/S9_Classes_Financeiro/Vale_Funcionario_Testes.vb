Imports System.Collections.ObjectModel
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Vale_Funcionario_Testes

    <Fact>
    Public Sub Vale_Pede_Valor_Vencimento_E_Descricao_E_So_Se_Baixa_Aberto_Com_Descricao()
        Dim Vales As New Classe_Financeiro_Vale_Funcionario
        Vales.Linha = New View_Funcionarios_Vales With {.Valor = 50D}
        Assert.Equal("Vencimento", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Vales.Validar_Linha()).Nome_Campo)
        Vales.Linha.Data_Vencimento = #6/30/2026#
        Assert.Equal("Descrição", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Vales.Validar_Linha()).Nome_Campo)

        Assert.Throws(Of Campo_Incorreto)(Sub() Vales.Pode_Dar_Baixa())
        Vales.Lista_Selecionados = New ObservableCollection(Of View_Funcionarios_Vales)({New View_Funcionarios_Vales With {.Baixado = True}})
        Assert.Equal("Baixado", Assert.Throws(Of Campo_Incorreto)(Sub() Vales.Pode_Dar_Baixa()).Nome_Campo)
        Vales.Lista_Selecionados = New ObservableCollection(Of View_Funcionarios_Vales)({New View_Funcionarios_Vales})
        Vales.Pode_Dar_Baixa()
        Assert.Equal("Descrição", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Vales.Validar_Baixa()).Nome_Campo)
    End Sub

    <Fact>
    Public Sub Vale_Dado_E_Uma_Conta_Paga_Ao_Funcionario_Pelo_Pagamento()
        Dim Vale As New View_Funcionarios_Vales With {.Valor = 150D, .Descricao = "Adiantamento", .Data_Lancamento = #6/1/2026#, .Data_Vencimento = #6/30/2026#}
        Dim Pagamento As New Financeiro_Formas_Recebimento_Pagamento_v2 With {.Ordem = 33, .Ordem_Caixa = 2, .Data = #6/2/2026#}

        Dim Conta = Classe_Financeiro_Vale_Funcionario.Conta_Do_Vale(Vale, Pagamento, 70, 1, 9)

        Assert.Equal(Classe_Financeiro_Contas_Filtros_v2.Codigo(S9_Ambiente.Enumerador.Financeiro.Pagar_Receber.Pagar), Conta.Pagar_Receber)
        Assert.Equal(Classe_Financeiro_Contas_Filtros_v2.Codigo(S9_Ambiente.Enumerador.Financeiro.Situacao_Conta.Efetivada), Conta.Situacao)
        Assert.Equal({70, 1, 9, 2, 33}, {Conta.Ordem_Cli_For, Conta.Ordem_Filial, Conta.Ordem_Plano_Contas3, Conta.Ordem_Caixa, Conta.Ordem_Formas_Recebimento_Pagamento})
        Assert.Equal({150D, 150D}, {Conta.Valor_Total, Conta.Valor_Pago})
        Assert.Equal(#6/2/2026#, Conta.Data_Pagamento.Value)
        Assert.Equal(#6/30/2026#, Conta.Data_Vencimento.Value)
    End Sub

    ''' <summary>A voucher paid from the bank with no bank account is refused before anything is written.</summary>
    <Fact>
    Public Sub Vale_Pago_Do_Banco_Sem_Conta_E_Recusado_Sem_Gravar_Nada()
        Dim Comandos = Consultas_Traduzidas_Testes.Comandos(
            Sub()
                Dim Vales As New Classe_Financeiro_Vale_Funcionario
                Vales.Linha = New View_Funcionarios_Vales With {.Ordem_Funcionario = 4, .Valor = 200D, .Descricao = "Adiantamento", .Data_Vencimento = #6/30/2026#}
                Dim Pagamento As New Classe_Formas_Recebimento_Pagamento_v2(S9_Ambiente.Enumerador.Financeiro.Pagar_Receber.Pagar,
                                                                            S9_Ambiente.Enumerador.Financeiro.Tela_De_Origem.Lancamento_Baixa_Vales_Funcionario, 0, 0, 200D)
                Pagamento.Linha.Conta_Bancaria_Valor = 200D
                Assert.Equal("Conta Bancária", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Vales.Gravar_Vale(Pagamento)).Nome_Campo)
            End Sub)
        Assert.DoesNotContain(Comandos, Function(C) C.StartsWith("INSERT"))
    End Sub

    ''' <summary>The search for employee 050, which the screen hands as the number 50, reads the vouchers of that employee.</summary>
    <Fact>
    Public Sub Busca_Pelo_Codigo_Com_Zeros_Le_Os_Vales_Do_Funcionario()
        Dim Funcionarios = {New Funcionarios With {.Ordem = 7, .Codigo = "050"}, New Funcionarios With {.Ordem = 8, .Codigo = "005"}}
        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(Sub() Call New Classe_Financeiro_Vale_Funcionario().Pesquisar(, 50),
                                                            New Dictionary(Of String, IEnumerable) From {{"Funcionarios", Funcionarios}})
        Assert.Contains("WHERE [Extent1].[Ordem_Funcionario] IN (7)", Servidor.Comandos.Last())
    End Sub

End Class
