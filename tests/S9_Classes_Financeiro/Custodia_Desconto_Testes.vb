Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Custodia_Desconto_Testes

    <Fact>
    Public Sub Envio_Ao_Banco_Pede_Banco_Conta_E_Plano_Das_Tarifas_Que_Nao_Passam_Do_Valor()
        Dim Controlador As New Classe_Financeiro_Contas_Manutencao_Custodia_Cheques_v2(Pagar_Receber.Receber, Tela_De_Origem.Custodia) With {.Valor_Total = 500D, .Valor_Taxa_Reais = 12D}
        Assert.Equal("Fornecedor", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Controlador.Validar_Dados()).Nome_Campo)

        Controlador.Detalhe_Cli_For.Desabilita_Buscas = True
        Controlador.Detalhe_Cli_For.Valor_Salvar = 8
        Controlador.Detalhe_Conta_Bancaria.Desabilita_Buscas = True
        Controlador.Detalhe_Conta_Bancaria.Valor_Salvar = 2
        Assert.Equal("Plano de Contas", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Controlador.Validar_Dados()).Nome_Campo)

        Controlador.Detalhe_Plano_Contas3_Conta_Pagar.Desabilita_Buscas = True
        Controlador.Detalhe_Plano_Contas3_Conta_Pagar.Valor_Salvar = 31
        Controlador.Validar_Dados()

        Controlador.Valor_Taxa_Reais = 500.01D
        Assert.Throws(Of Campo_Incorreto)(Sub() Controlador.Validar_Dados())
    End Sub

    <Fact>
    Public Sub Custodia_E_Desconto_Aceitam_Somente_Contas_Abertas_Ou_Devolvidas()
        Dim Conta = Function(Situacao As Situacao_Conta) CType(New View_Financeiro_Contas_Busca With {.Situacao = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao)}, IFinanceiro_Contas)
        Assert.True(Classe_Financeiro_Contas_Manutencao_Desconto_Custodia_v2.Abertas_Ou_Devolvidas({Conta(Situacao_Conta.Em_Aberto), Conta(Situacao_Conta.Devolvido)}))
        Assert.False(Classe_Financeiro_Contas_Manutencao_Desconto_Custodia_v2.Abertas_Ou_Devolvidas({Conta(Situacao_Conta.Em_Aberto), Conta(Situacao_Conta.Aberto_Descontado)}))
    End Sub

    Private Shared Function Cheques_Escolhidos(ParamArray Valores() As Decimal) As List(Of IFinanceiro_Contas)
        Return Valores.Select(Function(V, I) CType(New View_Financeiro_Contas_Busca With {.Ordem = I + 1, .Valor_Total = V}, IFinanceiro_Contas)).ToList()
    End Function

    <Fact>
    Public Sub Custodia_Dos_Cheques_Escolhidos_Limita_A_Tarifa_Ao_Valor_Deles()
        Dim Controlador As New Classe_Financeiro_Contas_Manutencao_Custodia_Cheques_v2(Pagar_Receber.Receber, Tela_De_Origem.Custodia) With {.Valor_Total = 1000D, .Valor_Taxa_Reais = 150D}
        Controlador.Detalhe_Cli_For.Desabilita_Buscas = True
        Controlador.Detalhe_Cli_For.Valor_Salvar = 8
        Controlador.Detalhe_Conta_Bancaria.Desabilita_Buscas = True
        Controlador.Detalhe_Conta_Bancaria.Valor_Salvar = 2
        Controlador.Detalhe_Plano_Contas3_Conta_Pagar.Desabilita_Buscas = True
        Controlador.Detalhe_Plano_Contas3_Conta_Pagar.Valor_Salvar = 31
        Assert.Throws(Of Campo_Incorreto)(Sub() Controlador.Custodiar_Cheques_Selecionados(Cheques_Escolhidos(60D, 40D)))
        Assert.Equal(100D, Controlador.Valor_Total)
    End Sub

    <Fact>
    Public Sub Desconto_Das_Contas_Escolhidas_Vai_Ao_Banco_E_Nao_Ao_Recebimento()
        Dim Controlador As New Classe_Financeiro_Contas_Manutencao_Desconto_Cheques_Duplicatas_v2(Pagar_Receber.Receber, Tela_De_Origem.Custodia)
        Assert.Equal("Fornecedor", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Controlador.Receber(Cheques_Escolhidos(80D), True)).Nome_Campo)
    End Sub

End Class
