Imports S9_Ambiente.Enumerador.Financeiro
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

End Class
