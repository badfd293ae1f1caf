''' <summary>
''' The line of an item in the market layout's list of products bought (the row's Movimento_Item_Saida): its
''' code and name, its quantity, its unit price and its total, as the item holds them while the screen edits it
''' (double click on the line).
''' ID_UC_Movimento is the identifier of the movement panel the row belongs to, given by the screen's movement
''' controller.
''' </summary>
Public Class UC_Prod_Servico_Editar_Grid

    Public Shared ReadOnly ID_UC_MovimentoProperty As DependencyProperty = DependencyProperty.Register("ID_UC_Movimento", GetType(Object), GetType(UC_Prod_Servico_Editar_Grid))
    Public Property ID_UC_Movimento As Object
        Get
            Return GetValue(ID_UC_MovimentoProperty)
        End Get
        Set(value As Object)
            SetValue(ID_UC_MovimentoProperty, value)
        End Set
    End Property

End Class
