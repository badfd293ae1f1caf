Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Conta_Caderno_Fecha_Conta_Testes

    <Fact>
    Public Sub Fechamento_Tem_O_Cliente_E_A_Tabela_Escolhidos_Ate_Limpar_Os_Campos()
        Dim Controlador As New Classe_Financeiro_Conta_Caderno_Fecha_Conta_v2()
        Assert.Null(Controlador.Cliente_ID)
        Controlador.Filtro.Detalhe_Cli_For.Desabilita_Buscas = True
        Controlador.Filtro.Detalhe_Cli_For.Valor_Salvar = 7
        Controlador.Filtro.Detalhe_Tabela_Preco.RegistroSelecionadoPesquisa = New Tabelas_Preco With {.Ordem = 2, .Nome = "Varejo"}
        Controlador.Descricao = "Fechamento de junho"
        Assert.Equal(7, Controlador.Cliente_ID)
        Assert.Equal(2, CInt(Controlador.Filtro.Detalhe_Tabela_Preco.Valor_Chave))

        Controlador.Limpar_Campos()
        Assert.Null(Controlador.Cliente_ID)
        Assert.Null(Controlador.Filtro.Detalhe_Tabela_Preco.Valor_Chave)
        Assert.Null(Controlador.Descricao)
    End Sub

End Class
