Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classes
Imports Xunit

Public Class Filtros_Configuracoes_Testes

    <Fact>
    Public Sub Campo_Escolhido_Que_A_Tela_Remove_Da_Lugar_A_Um_Campo_Livre()
        Dim Filtros As New Classe_Financeiro_Contas_Filtros_Configuracoes_v2("Teste")
        Filtros.Campo1 = Itens_Filtro_Pesquisa.Vendedor
        Filtros.Campo2 = Itens_Filtro_Pesquisa.Banco
        Filtros.Campo3 = Itens_Filtro_Pesquisa.Cliente_Fornecedor
        Filtros.Campos_Remover.Add(Itens_Filtro_Pesquisa.Vendedor)
        Filtros.Campos_Remover.Add(Itens_Filtro_Pesquisa.Caixa)

        Filtros.Atualiza_Filtro_Pesquisa()

        Assert.Equal(Itens_Filtro_Pesquisa.Conta_Bancaria, Filtros.Campo1)
        Assert.Equal(Itens_Filtro_Pesquisa.Banco, Filtros.Campo2)
        Assert.Equal(Itens_Filtro_Pesquisa.Cliente_Fornecedor, Filtros.Campo3)
        Assert.DoesNotContain(Filtros.Campos, Function(C) C.Codigo = Itens_Filtro_Pesquisa.Vendedor)
    End Sub

End Class
