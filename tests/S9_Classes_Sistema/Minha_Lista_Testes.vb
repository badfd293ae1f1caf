Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Minha_Lista_Testes

    <Fact>
    Public Sub Minha_Lista_Recebe_Os_Selecionados_Uma_Vez_E_A_Acao_Soma_A_Lista_Ou_Os_Selecionados()
        Dim Lista As New Classe_Minha_Lista(Of Financeiro_Contas, IFinanceiro_Contas, S9Classe_Dados(Of Financeiro_Contas))(Nothing, Function(C) C.Valor_Base, Function(C) C.Ordem)
        Dim A As New Financeiro_Contas With {.Ordem = 1, .Valor_Base = 10D}
        Dim B As New Financeiro_Contas With {.Ordem = 2, .Valor_Base = 5.5D}
        Dim Copia_A As New Financeiro_Contas With {.Ordem = 1, .Valor_Base = 10D}
        Lista.Lista_Filtrada.Add(A)
        Lista.Lista_Filtrada.Add(B)

        Lista.Lista_Filtrada_Selecionados.Add(B)
        Assert.Equal(5.5D, Lista.Valor_Somatoria_Lista_Selecionados)

        Lista.Lista_Filtrada_Selecionados.Add(A)
        Lista.Adicionar_Selecionados()
        Lista.Lista_Filtrada.Add(Copia_A)
        Lista.Lista_Filtrada_Selecionados.Add(Copia_A)
        Lista.Adicionar_Selecionados()
        Assert.Equal(2, Lista.Minha_Lista.Count)
        Assert.Empty(Lista.Lista_Filtrada)
        Assert.Equal(15.5D, Lista.Valor_Somatoria_Lista_Selecionados)

        Lista.Minha_Lista_Selecionados.Add(B)
        Lista.Remover_Selecionardos_Minha_Lista()
        Assert.Equal({A}, Lista.Lista_Selecionados.ToArray())
        Assert.Equal({B}, Lista.Lista_Filtrada.ToArray())
    End Sub

End Class
