Imports S9_Classes
Imports Xunit

Public Class Copiar_Impostos_Testes

    <Fact>
    Public Sub CST_Copiado_Aos_Produtos_Nao_Excluidos_E_PIS_COFINS_Tambem_Aos_Servicos()
        Dim Controlador As New Classe_Movimento_Item_Entrada_Tela_Entrada
        Dim Produto As New Movimento_Item_Entrada
        Dim Servico As New Movimento_Item_Entrada
        Dim Excluido As New Movimento_Item_Entrada
        Produto.Linha_Banco_Dados.Tipo = "P"
        Servico.Linha_Banco_Dados.Tipo = "V"
        Excluido.Linha_Banco_Dados.Tipo = "P"
        For Each I In {Produto, Servico, Excluido}
            Controlador.Lista_Adiciona_Linha(I)
        Next
        Excluido.Linha_Banco_Dados.Linha_Excluida = True

        Controlador.Copiar_CST_ICMS("060")
        Controlador.Copiar_CST_PIS_COFINS("50")

        Assert.Equal("060", Produto.Linha_Banco_Dados.ICMS_CST_CSOSN)
        Assert.Null(Servico.Linha_Banco_Dados.ICMS_CST_CSOSN)
        Assert.Null(Excluido.Linha_Banco_Dados.ICMS_CST_CSOSN)
        Assert.Equal("50", Produto.Linha_Banco_Dados.PIS_COFINS_CST)
        Assert.Equal("50", Servico.Linha_Banco_Dados.PIS_COFINS_CST)
    End Sub

End Class
