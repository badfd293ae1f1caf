Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Conta_Paga_Cartao_Testes

    <Fact>
    Public Sub Conta_Paga_Do_Cartao_So_Se_Gera_Depois_De_Validada()
        Dim Conta As New Classe_Formas_Recebimento_Pagamento_Conta_Paga_Cartao With {.Valor = 12.9D}
        Conta.Detalhe_Cli_For.Desabilita_Buscas = True
        Conta.Detalhe_Plano_Contas3.Desabilita_Buscas = True
        Assert.Equal("Fornecedor", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Conta.Validar_Dados()).Nome_Campo)
        Assert.Null(Conta.Gerar_Conta(1, 2, #5/4/2026#, Tela_De_Origem.Caixa))

        Conta.Detalhe_Cli_For.Valor_Salvar = 9
        Conta.Detalhe_Plano_Contas3.Valor_Salvar = 4
        Conta.Descricao = "Taxa da administradora"
        Conta.Validar_Dados()
        Dim Gerada = Conta.Gerar_Conta(1, 2, #5/4/2026#, Tela_De_Origem.Caixa)
        Assert.Equal(12.9D, Gerada.Valor_Pago)
        Assert.Equal(9, Gerada.Ordem_Cli_For)
        Assert.Equal(S9_Classes.Classe_Financeiro_Contas_Filtros_v2.Codigo(Pagar_Receber.Pagar), Gerada.Pagar_Receber)

        Conta.Limpar_Dados()
        Assert.Null(Conta.Gerar_Conta(1, 2, #5/4/2026#, Tela_De_Origem.Caixa))
    End Sub

End Class
