Imports S9_Ambiente.Enumerador
Imports S9_Utilitarios_Dados

''' <summary>
''' The items of a movement of the service order screens.
''' </summary>
Public Class Classe_Movimento_Item_Saida_Tela_Ordem_Servico
    Inherits Classe_Movimento_Item(Of Movimento_Item_Saida)

    ''' <summary>
    ''' Whether the stock of the item's product in the order's branch (of its colour, size and edition; the order's own
    ''' movement left out) covers the item's quantity. Services hold no stock and always pass.
    ''' </summary>
    Public Function Tem_Estoque(Item As Movimento_Item) As Boolean
        Dim Linha_Item = Item.Linha_Banco_Dados
        If Not Linha_Item.Ordem_Prod_Serv.HasValue Then Return True
        If Linha_Item.Tipo = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Tipos_Prod_Serv.Servico)) Then Return True
        Dim Movimento = If(Controlador_Movimento Is Nothing, Nothing, Controlador_Movimento.Linha)
        Dim Estoque = Funcoes_Util_Dados.Retorna_Estoque(If(Movimento Is Nothing, 0, Movimento.Ordem_Filial), Linha_Item.Ordem_Prod_Serv.Value, Tipos_Prod_Serv.Produto,
                                                         Linha_Item.Ordem_Tamanho, Linha_Item.Ordem_Cor, Linha_Item.Ordem_Edicao, 0, 0, If(Movimento Is Nothing, 0, Movimento.Ordem))
        Return Estoque.Estoque_Atual >= Item.Quantidade
    End Function

End Class
