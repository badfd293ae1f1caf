Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Arvore_Contas_Testes

    ''' <summary>
    ''' The account tree puts each account under the one it was made from, marks the renegotiated ones for their details
    ''' button and the account it was opened for.
    ''' </summary>
    <Fact>
    Public Sub Contas_Ficam_Sob_A_Conta_De_Origem_E_A_Pedida_Fica_Marcada()
        Dim Contas = {New Financeiro_Contas With {.Ordem = 1, .Data_Vencimento = #2024-01-10#},
                      New Financeiro_Contas With {.Ordem = 2, .Ordem_Financeiro_Relacao = 1, .Data_Vencimento = #2024-02-10#},
                      New Financeiro_Contas With {.Ordem = 3, .Ordem_Renegociado_Agrupado = 9, .Data_Vencimento = #2024-01-05#}}
        Dim Arvore As New Classe_Financeiro_Visualizar_TreeView With {.Ordem_Conta = 2, .Contas = Contas.ToList()}

        Arvore.Pesquisar()

        Assert.Equal({3, 1}, Arvore.Arvore_Principal.Select(Function(N) N.Ordem_Conta))
        Assert.Equal("R", Arvore.Arvore_Principal(0).Tipo_Lista)
        Dim Filha = Assert.Single(Arvore.Arvore_Principal(1).Sub_Items)
        Assert.Equal(2, Filha.Ordem_Conta)
        Assert.True(Filha.Selecionada)
        Assert.False(Arvore.Arvore_Principal(1).Selecionada)
    End Sub

End Class
