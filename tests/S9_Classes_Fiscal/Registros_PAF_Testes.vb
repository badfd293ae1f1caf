Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Registros_PAF_Testes

    <Fact>
    Public Sub Produto_Do_Estoque_Parcial_Entra_Uma_Vez()
        Dim Controlador As New Classe_Registros_PAF
        Assert.False(Controlador.Adicionar_Produto())
        Controlador.Detalhe_Produto.Linha_Detalhe = New Prod_Serv With {.Ordem = 7}
        Assert.True(Controlador.Adicionar_Produto())
        Controlador.Detalhe_Produto.Linha_Detalhe = New Prod_Serv With {.Ordem = 7}
        Assert.False(Controlador.Adicionar_Produto())
    End Sub

End Class
