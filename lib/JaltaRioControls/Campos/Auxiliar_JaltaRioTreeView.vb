''' <summary>
''' Finds, among the rows a tree has generated (at any depth), the first one the condition accepts.
''' </summary>
Public Module Auxiliar_JaltaRioTreeView

    Public Function Localiza_TreeViewItem(Arvore As ItemsControl, Condicao As Func(Of TreeViewItem, Boolean)) As TreeViewItem
        If Arvore Is Nothing Then Return Nothing
        For Each Item As Object In Arvore.Items
            Dim Linha = TryCast(Arvore.ItemContainerGenerator.ContainerFromItem(Item), TreeViewItem)
            If Linha Is Nothing Then Continue For
            If Condicao(Linha) Then Return Linha
            Dim Achado = Localiza_TreeViewItem(Linha, Condicao)
            If Achado IsNot Nothing Then Return Achado
        Next
        Return Nothing
    End Function

End Module
