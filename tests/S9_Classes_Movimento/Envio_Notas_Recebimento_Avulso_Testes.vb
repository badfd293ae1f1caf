Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Envio_Notas_Recebimento_Avulso_Testes

    <Fact>
    Public Sub Produto_De_CFOP_Controlado_Vai_Em_Nota_So_Sua()
        Dim Item = Function(CFOP As String, Com_Controle As Boolean) New View_Movimento_Prod_Serv With {.Codigo_CFOP_Prod_NF = CFOP, .Prod_Serv_Possui_CFOP_Controlado = Com_Controle}
        Dim Controlado = Item("5405", True)

        Assert.Same(Controlado, Classe_Movimento_Saida_Tela_Saida.Item_CFOP_Controlado_Com_Outros({Item("5102", False), Controlado}))
        Assert.Null(Classe_Movimento_Saida_Tela_Saida.Item_CFOP_Controlado_Com_Outros({Controlado, Item("5405", False)}))
        Assert.Null(Classe_Movimento_Saida_Tela_Saida.Item_CFOP_Controlado_Com_Outros({Item("5102", False), Item("5405", False)}))
    End Sub

End Class
