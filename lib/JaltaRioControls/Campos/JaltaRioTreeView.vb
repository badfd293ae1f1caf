''' <summary>Árvore das telas; Filtrar mostra só os itens do primeiro nível que o filtro aceita.</summary>
Public Class JaltaRioTreeView
    Inherits TreeView

    ''' <summary>Aplica o filtro aos itens da árvore (Nothing mostra todos).</summary>
    Public Sub Filtrar(Filtro As Func(Of Object, Boolean))
        If Filtro Is Nothing Then
            Items.Filter = Nothing
        Else
            Items.Filter = New Predicate(Of Object)(Function(Item) Filtro(Item))
        End If
    End Sub

    #Region "Propriedades das telas"
    ' Valores que as telas definem no XAML; os estilos e modelos do controle os leem.

    #End Region

    ''' <summary>The rows of the tree are JaltaRioTreeViewItem.</summary>
    Protected Overrides Function GetContainerForItemOverride() As DependencyObject
        Return New JaltaRioTreeViewItem
    End Function

End Class
