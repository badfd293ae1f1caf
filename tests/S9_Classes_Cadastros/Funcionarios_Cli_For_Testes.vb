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
    End Sub

    <Fact>
    Public Sub Fornecedor_Do_Funcionario_Aparece_Ao_Carregar_E_O_Codigo_Digitado_E_Gravado()
        ' The company tab's supplier boxes show the controller's supplier: employee 50's when loaded; 900 typed for 51 is
        ' written, and the box emptied and saved again removes the link.
        Assert.Equal("Detalhe_Cli_For.Valor_Chave", Campos_Ligados_Testes.Caminho("UC_Funcionarios_Empresa", "Codigo_Fornecedor", "Text"))
        Assert.Equal("Detalhe_Cli_For.Valor_Detalhe", Campos_Ligados_Testes.Caminho("UC_Funcionarios_Empresa", "Nome_Fornecedor", "Text"))
        Dim Nome As Object = Nothing, Vinculo = -1
        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(Sub()
                                                                Dim Controlador As New Classe_Funcionarios With {.Linha = New Funcionarios With {.Ordem = 50, .Ordem_Cli_For = 7}}
                                                                Nome = Controlador.Detalhe_Cli_For.Valor_Detalhe
                                                                Controlador.Nova_Linha()
                                                                Controlador.Linha.Codigo = "51" : Controlador.Linha.Nome = "Bia" : Controlador.Linha.Apelido = "Bia" : Controlador.Linha.Senha = "x"
                                                                Controlador.Detalhe_Cli_For.Valor_Chave = "900"
                                                                Controlador.Gravar_Linha()
                                                                Controlador.Detalhe_Cli_For.Valor_Chave = ""
                                                                Controlador.Gravar_Linha()
                                                                Vinculo = Controlador.Linha.Ordem_Cli_For
                                                            End Sub, New Dictionary(Of String, IEnumerable) From {{"Cli_For", {New Cli_For With {.Ordem = 7, .Codigo = "900", .Nome = "Ana Fornecimentos"}}}})
        Assert.Equal("Ana Fornecimentos", Nome)
        Assert.Equal(7, Servidor.Inserida("Funcionarios")("Ordem_Cli_For"))
        Assert.Equal(0, Vinculo)
    End Sub

    ''' <summary>
    ''' An employee made a supplier and a branch made a customer are written in the current branch, so a customer search
    ''' limited to it lists them.
    ''' </summary>
    <Fact>
    Public Sub Fornecedor_Do_Funcionario_E_Cliente_Da_Filial_Sao_Gravados_Na_Filial_Atual()
        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Call New Classe_Cli_For(True).Gravar_Funcionario_Cli_For(New Funcionarios With {.Nome = "Ana"}, False, 0)
                Call New Classe_Cli_For().Gravar_Filial_Cli_For(New Filiais With {.Nome = "Loja 2"}, False, 0)
            End Sub)
        Dim Gravados = Servidor.Valores.Where(Function(V, I) Servidor.Comandos(I).StartsWith("INSERT [dbo].[Cli_For](")).ToList()
        Assert.Equal({"Ana", "Loja 2"}, Gravados.Select(Function(V) V("Nome")))
        Assert.All(Gravados, Sub(V) Assert.Equal(3, V("Ordem_Filial")))
    End Sub

End Class
