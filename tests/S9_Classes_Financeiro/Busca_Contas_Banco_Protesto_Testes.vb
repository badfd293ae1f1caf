Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Busca_Contas_Banco_Protesto_Testes

    <Fact>
    Public Sub Conta_Bancaria_So_Filtra_Marcada_E_Protestado_Deixa_So_As_Protestadas()
        Dim Contas = {
            New Financeiro_Contas With {.Ordem = 1, .Ordem_Conta_Bancaria = 5, .Protestado = True},
            New Financeiro_Contas With {.Ordem = 2, .Ordem_Conta_Bancaria = 5},
            New Financeiro_Contas With {.Ordem = 3, .Ordem_Conta_Bancaria = 6, .Protestado = True}}.AsQueryable()
        Dim Filtro As New Classe_Financeiro_Contas_Filtros_v2
        Filtro.Detalhe_Conta_Bancaria.Desabilita_Buscas = True
        Filtro.Detalhe_Conta_Bancaria.Valor_Salvar = 5
        Dim Ordens = Function() Filtro.Aplicar(Contas).Select(Function(C) C.Ordem).OrderBy(Function(O) O).ToArray()

        Assert.Equal({1, 2, 3}, Ordens())
        Filtro.Check_Banco = True
        Assert.Equal({1, 2}, Ordens())
        Filtro.Protestado = True
        Assert.Equal({1}, Ordens())
    End Sub

End Class
