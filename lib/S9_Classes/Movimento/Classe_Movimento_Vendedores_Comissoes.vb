''' <summary>
''' The sellers' commissions of a movement: for each item not deleted, its seller
''' (Movimento_Item.Controlador_Vendedor_1); a seller not found stays a new line of its controller.
''' </summary>
Public Class Classe_Movimento_Vendedores_Comissoes

    ''' <summary>The seller of one item, read by his controller (Controlador_Pai).</summary>
    Public Class Comissao_Item
        Public Property Item As Movimento_Item
        Public Property Controlador_Pai As Classe_Funcionarios

        ''' <summary>Whether the item's seller was not found (his controller holds a new line).</summary>
        Public ReadOnly Property Linha_Nova As Boolean
            Get
                Return Controlador_Pai.Linha_Nova
            End Get
        End Property
    End Class

    ''' <summary>The items' sellers, read from the movement's items when asked.</summary>
    Public Class Itens
        Private ReadOnly _Movimento As Classe_Movimento

        Public Sub New(Movimento As Classe_Movimento)
            _Movimento = Movimento
        End Sub

        Public ReadOnly Property Lista As List(Of Comissao_Item)
            Get
                Return _Movimento.Controlador_Itens.Lista_Sem_Excluidos.
                    Select(Function(I) New Comissao_Item With {.Item = I, .Controlador_Pai = I.Controlador_Vendedor_1}).ToList()
            End Get
        End Property
    End Class

    Public Class Comissoes
        Public Property Controlador_Vendedores_Comissoes_Itens As Itens
    End Class

    Public Sub New(Movimento As Classe_Movimento)
        Linha = New Comissoes With {.Controlador_Vendedores_Comissoes_Itens = New Itens(Movimento)}
    End Sub

    Public ReadOnly Property Linha As Comissoes

End Class
