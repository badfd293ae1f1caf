Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Financeiro_Contas_Bancarias_Testes

    <Fact>
    Public Sub Conta_Restrita_Pede_Funcionarios_E_Conta_De_Boleto_Pede_Os_Dados_Do_Boleto()
        Dim Controlador As New Classe_Contas_Bancarias
        Controlador.Linha = New Contas_Bancarias With {.Codigo = "1", .Nome = "Conta Movimento", .Ordem_Banco = 3, .Agencia = "0123",
                                                       .Numero_Conta = "4567", .Ordem_Fornecedor = 8, .Restringir_Funcionarios = True}
        Assert.Equal("Funcionários", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Controlador.Validar()).Nome_Campo)

        Dim Ana As New Funcionarios With {.Ordem = 5, .Codigo = "5", .Nome = "Ana"}
        Controlador.Controlador_Funcionarios_Contas_Bancarias.Adiciona_Funcionarios({Ana, Ana, New Funcionarios With {.Ordem = 6, .Codigo = "6", .Nome = "Bia"}})
        Assert.Equal(2, Controlador.Controlador_Funcionarios_Contas_Bancarias.Funcionarios.Count)
        Controlador.Controlador_Funcionarios_Contas_Bancarias.Remove_Funcionario("6")
        Assert.Equal({"Ana"}, Controlador.Controlador_Funcionarios_Contas_Bancarias.Funcionarios.Select(Function(F) F.Nome_Funcionario).ToArray())
        Controlador.Validar()

        Controlador.Linha.Cliente_Gera_Boleto = True
        Assert.Equal("Layout", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Controlador.Validar()).Nome_Campo)
        Controlador.Linha.Layout_Boleto = "341"
        Controlador.Linha.Ordem_Filial_Boleto = 1
        Controlador.Linha.Carteira = "109"
        Controlador.Linha.Nosso_Numero = "1"
        Controlador.Linha.Codigo_Beneficiario = "12345"
        Assert.Equal("Local de Pagamento", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Controlador.Validar()).Nome_Campo)
    End Sub

End Class
