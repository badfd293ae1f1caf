Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Retirar_Titulos_Protesto_Testes

    <Fact>
    Public Sub Retirada_Pede_Titulos_Escolhidos_E_Filial_Habilitada()
        Dim Controlador As New Classe_Financeiro_Contas_Retirar_Titulos_Protesto
        Dim Titulo As New View_Financeiro_Contas_Busca With {.Ordem = 7, .Valor_Total = 120D}
        Controlador.Lista_Contas_Retirar_Protesto.Add(Titulo)
        Controlador.Lista_Contas_Retirar_Protesto.Add(New View_Financeiro_Contas_Busca With {.Ordem = 8, .Valor_Total = 30D})
        Dim Retirar = Function() Controlador.Retirar_Protesto(Controlador.Lista_Contas_Retirar_Protesto, Date.Today).Result

        Assert.Equal(-1, Retirar())
        Controlador.Atualizar_Valor_Contas_Selecionadas({Titulo})
        Assert.Equal(120D, Controlador.Valor_Contas_Selecionadas)
        Assert.Equal(-4, Retirar())
        Controlador.Filial_Busca = New Filiais With {.Nome = "CENTRO", .Bloqueado = True}
        Assert.Equal(-3, Retirar())
        Assert.Contains("CENTRO", Controlador.Retorno_Erro)
    End Sub

End Class
