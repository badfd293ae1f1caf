Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Pedido_Venda_Entrega_Testes

    <Fact>
    Public Sub Pedido_Nunca_Entregue_Tem_Tudo_A_Entregar_E_Linha_Entregue_Nao_Se_Divide()
        Dim Pedido As New Classe_Movimento_Saida_Tela_Saida
        Pedido.Linha = New S9_Classe_Dados.Movimento With {.Efetivado_Estoque = True}
        For Each Quantidade In {3D, 5D}
            Dim Item As New Movimento_Item_Saida
            Item.Linha_Banco_Dados.Tipo = "P"
            Item.Quantidade = Quantidade
            Pedido.Controlador_Itens.Lista_Adiciona_Linha(Item)
        Next

        Dim Entrega As New Classe_Movimento_Pedido_Venda(Pedido)
        Assert.Equal({3D, 5D}, Entrega.Lista_Itens.Select(Function(I) I.Linha_Banco_Dados.Saldo).ToArray())

        Dim Entregue = Entrega.Lista_Itens(0)
        Entregue.Linha_Banco_Dados.Saldo = 0
        Assert.Throws(Of Campo_Incorreto)(Sub() Entrega.Validar_Dividir_Linha(Entregue))
        Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Entrega.Confirmar_Saida())
    End Sub

End Class
