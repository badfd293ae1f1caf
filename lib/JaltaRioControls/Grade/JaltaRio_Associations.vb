''' <summary>
''' What a grid cell is joined to: Associacao (the row's association whose key, saved value and detail the cell
''' shows and fills), Itens (the list the association searches) and B_Detalhe_PopUp (the detail button the cell of
''' the selected row shows; the screen's handler works on the grid's selected row).
''' </summary>
Public Class JaltaRio_Associations

    Public Shared ReadOnly AssociacaoProperty As DependencyProperty = DependencyProperty.RegisterAttached("Associacao", GetType(Object), GetType(JaltaRio_Associations))

    Public Shared Function GetAssociacao(Elemento As DependencyObject) As Object
        Return Elemento.GetValue(AssociacaoProperty)
    End Function

    Public Shared Sub SetAssociacao(Elemento As DependencyObject, Valor As Object)
        Elemento.SetValue(AssociacaoProperty, Valor)
    End Sub

    Public Shared ReadOnly ItensProperty As DependencyProperty = DependencyProperty.RegisterAttached("Itens", GetType(Object), GetType(JaltaRio_Associations))

    Public Shared Function GetItens(Elemento As DependencyObject) As Object
        Return Elemento.GetValue(ItensProperty)
    End Function

    Public Shared Sub SetItens(Elemento As DependencyObject, Valor As Object)
        Elemento.SetValue(ItensProperty, Valor)
    End Sub

    Public Shared ReadOnly B_Detalhe_PopUpProperty As DependencyProperty = DependencyProperty.RegisterAttached("B_Detalhe_PopUp", GetType(UIElement), GetType(JaltaRio_Associations),
        New PropertyMetadata(Nothing, AddressOf B_Detalhe_PopUp_Mudou))

    Public Shared Function GetB_Detalhe_PopUp(Elemento As DependencyObject) As UIElement
        Return CType(Elemento.GetValue(B_Detalhe_PopUpProperty), UIElement)
    End Function

    Public Shared Sub SetB_Detalhe_PopUp(Elemento As DependencyObject, Valor As UIElement)
        Elemento.SetValue(B_Detalhe_PopUpProperty, Valor)
    End Sub

    ''' <summary>A cell given a detail button shows it while its row is selected (one button moves between rows).</summary>
    Private Shared Sub B_Detalhe_PopUp_Mudou(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim Celula = TryCast(d, DataGridCell)
        If Celula Is Nothing Then Exit Sub
        RemoveHandler Celula.Selected, AddressOf Celula_Selecionada
        RemoveHandler Celula.Unselected, AddressOf Celula_Desmarcada
        If e.NewValue Is Nothing Then Exit Sub
        AddHandler Celula.Selected, AddressOf Celula_Selecionada
        AddHandler Celula.Unselected, AddressOf Celula_Desmarcada
        If Celula.IsSelected Then Mostrar_Botao(Celula)
    End Sub

    Private Shared Sub Celula_Selecionada(sender As Object, e As RoutedEventArgs)
        Mostrar_Botao(CType(sender, DataGridCell))
    End Sub

    Private Shared Sub Celula_Desmarcada(sender As Object, e As RoutedEventArgs)
        Dim Celula = CType(sender, DataGridCell)
        If Celula.Content Is GetB_Detalhe_PopUp(Celula) Then Celula.Content = Nothing
    End Sub

    Private Shared Sub Mostrar_Botao(Celula As DataGridCell)
        Dim Botao = GetB_Detalhe_PopUp(Celula)
        If Botao Is Nothing OrElse Celula.Content Is Botao Then Exit Sub
        Dim Anterior = TryCast(LogicalTreeHelper.GetParent(Botao), ContentControl)
        If Anterior Is Nothing Then Anterior = TryCast(VisualTreeHelper.GetParent(Botao), ContentControl)
        If Anterior IsNot Nothing AndAlso Anterior.Content Is Botao Then Anterior.Content = Nothing
        Celula.Content = Botao
    End Sub

End Class
