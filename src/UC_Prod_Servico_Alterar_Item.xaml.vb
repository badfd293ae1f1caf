''' <summary>
''' The line over an item of the market layout's list of products bought while that item is being changed: it
''' names the item (the row's Movimento_Item_Saida) and shows only while the item is being edited (Editando). ID_UC_Movimento is the identifier of the movement panel the
''' row belongs to, given by the screen's movement controller.
''' </summary>
Public Class UC_Prod_Servico_Alterar_Item

    Public Shared ReadOnly ID_UC_MovimentoProperty As DependencyProperty = DependencyProperty.Register("ID_UC_Movimento", GetType(Object), GetType(UC_Prod_Servico_Alterar_Item))
    Public Property ID_UC_Movimento As Object
        Get
            Return GetValue(ID_UC_MovimentoProperty)
        End Get
        Set(value As Object)
            SetValue(ID_UC_MovimentoProperty, value)
        End Set
    End Property

End Class
