Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Funcionarios_Cli_For_Testes

    <Fact>
    Public Sub O_Fornecedor_Cadastrado_Para_O_Funcionario_Fica_Ligado_A_Ele_Ao_Gravar()
        Dim Controlador As New Classe_Funcionarios With {.Linha = New Funcionarios With {.Ordem = 3, .Codigo = "3", .Nome = "Ana", .Apelido = "Ana", .Senha = "x"}}
        Controlador.Detalhe_Cli_For.Desabilita_Buscas = True
        Controlador.Detalhe_Cli_For.Valor_Salvar = 42
        Controlador.Detalhe_Cli_For.Desabilita_Buscas = False

        ' No database here: the write itself fails after the row took the link.
        Assert.ThrowsAny(Of Exception)(Sub() Controlador.Gravar_Linha())

        Assert.Equal(42, Controlador.Linha.Ordem_Cli_For)
        Assert.Null(Controlador.Detalhe_Cli_For.Valor_Salvar)
    End Sub

End Class
