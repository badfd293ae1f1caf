Public Class JaltaRioTreeViewItem
    Inherits TreeViewItem

    #Region "Propriedades das telas"
    ' Valores que as telas definem no XAML; os estilos e modelos do controle os leem.

    #End Region

    ''' <summary>The rows of the tree are JaltaRioTreeViewItem.</summary>
    Protected Overrides Function GetContainerForItemOverride() As DependencyObject
        Return New JaltaRioTreeViewItem
    End Function

End Class
