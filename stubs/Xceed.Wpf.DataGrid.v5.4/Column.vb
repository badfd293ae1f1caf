' Stand-in for Xceed.Wpf.DataGrid.Column (Xceed DataGrid for WPF): a column that shows the field FieldName of each row
' under the header Title, through CellContentTemplate when one is given (else as text in CellContentStringFormat), and
' edits it with its CellEditor's EditTemplate (else a text box) unless it is ReadOnly.
Public Class Column
    Inherits ColumnBase

    Public Shared ReadOnly FieldNameProperty As DependencyProperty = DependencyProperty.Register("FieldName", GetType(String), GetType(Column), New PropertyMetadata(Nothing, AddressOf FieldName_Alterado))
    Public Shared ReadOnly CellContentTemplateProperty As DependencyProperty = DependencyProperty.Register("CellContentTemplate", GetType(DataTemplate), GetType(Column))
    Public Shared ReadOnly CellEditorProperty As DependencyProperty = DependencyProperty.Register("CellEditor", GetType(CellEditor), GetType(Column))
    Public Shared ReadOnly CellContentStringFormatProperty As DependencyProperty = DependencyProperty.Register("CellContentStringFormat", GetType(String), GetType(Column))
    Public Shared ReadOnly VerticalContentAlignmentProperty As DependencyProperty = DependencyProperty.Register("VerticalContentAlignment", GetType(VerticalAlignment), GetType(Column), New PropertyMetadata(VerticalAlignment.Center))

    Public Property FieldName As String
        Get
            Return CType(GetValue(FieldNameProperty), String)
        End Get
        Set(value As String)
            SetValue(FieldNameProperty, value)
        End Set
    End Property

    Public Property CellContentTemplate As DataTemplate
        Get
            Return CType(GetValue(CellContentTemplateProperty), DataTemplate)
        End Get
        Set(value As DataTemplate)
            SetValue(CellContentTemplateProperty, value)
        End Set
    End Property

    Public Property CellEditor As CellEditor
        Get
            Return CType(GetValue(CellEditorProperty), CellEditor)
        End Get
        Set(value As CellEditor)
            SetValue(CellEditorProperty, value)
        End Set
    End Property

    Public Property CellContentStringFormat As String
        Get
            Return CType(GetValue(CellContentStringFormatProperty), String)
        End Get
        Set(value As String)
            SetValue(CellContentStringFormatProperty, value)
        End Set
    End Property

    Public Property VerticalContentAlignment As VerticalAlignment
        Get
            Return CType(GetValue(VerticalContentAlignmentProperty), VerticalAlignment)
        End Get
        Set(value As VerticalAlignment)
            SetValue(VerticalContentAlignmentProperty, value)
        End Set
    End Property

    Private Shared Sub FieldName_Alterado(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim Coluna = DirectCast(d, Column)
        Coluna.SortMemberPath = CStr(e.NewValue)
        If Coluna.Title Is Nothing Then Coluna.Header = e.NewValue
    End Sub

    ''' <summary>The binding of a cell to the row's field; an unbound column has none.</summary>
    Protected Overridable Function Ligacao_Campo(Edicao As Boolean) As BindingBase
        If String.IsNullOrEmpty(FieldName) Then Return Nothing
        Return New Binding(FieldName) With {.Mode = If(Edicao, BindingMode.TwoWay, BindingMode.OneWay),
                                             .UpdateSourceTrigger = UpdateSourceTrigger.PropertyChanged}
    End Function

    Private Function Nova_Celula(Modelo As DataTemplate, Edicao As Boolean) As DataCell
        Dim Celula As New DataCell(Me) With {.ContentTemplate = Modelo, .VerticalContentAlignment = VerticalContentAlignment,
                                              .VerticalAlignment = VerticalContentAlignment}
        If Modelo Is Nothing Then Celula.ContentStringFormat = CellContentStringFormat
        Dim Ligacao = Ligacao_Campo(Edicao)
        If Ligacao IsNot Nothing Then BindingOperations.SetBinding(Celula, ContentControl.ContentProperty, Ligacao)
        Return Celula
    End Function

    Protected Overrides Function GenerateElement(cell As DataGridCell, dataItem As Object) As FrameworkElement
        Return Nova_Celula(CellContentTemplate, False)
    End Function

    Protected Overrides Function GenerateEditingElement(cell As DataGridCell, dataItem As Object) As FrameworkElement
        If [ReadOnly] Then Return Nova_Celula(CellContentTemplate, False)
        If CellEditor IsNot Nothing AndAlso CellEditor.EditTemplate IsNot Nothing Then Return Nova_Celula(CellEditor.EditTemplate, True)
        ' A content template without an editor edits through its own controls (e.g. a two-way check box).
        If CellContentTemplate IsNot Nothing Then Return Nova_Celula(CellContentTemplate, False)

        ' A plain field is typed as text.
        Dim Texto As New TextBox With {.VerticalContentAlignment = VerticalContentAlignment, .BorderThickness = New Thickness(0)}
        Dim Ligacao = Ligacao_Campo(True)
        If Ligacao IsNot Nothing Then BindingOperations.SetBinding(Texto, TextBox.TextProperty, Ligacao)
        Return Texto
    End Function

    ''' <summary>The keyboard goes to the first control of the editor once it is laid out.</summary>
    Protected Overrides Function PrepareCellForEdit(editingElement As FrameworkElement, editingEventArgs As RoutedEventArgs) As Object
        editingElement.Dispatcher.BeginInvoke(
            Sub()
                Dim Alvo = Primeiro_Focavel(editingElement)
                If Alvo Is Nothing Then Exit Sub
                Alvo.Focus()
                If TypeOf Alvo Is TextBox Then DirectCast(Alvo, TextBox).SelectAll()
            End Sub, Threading.DispatcherPriority.Loaded)
        Return Nothing
    End Function

    Private Shared Function Primeiro_Focavel(Elemento As DependencyObject) As UIElement
        Dim Controle = TryCast(Elemento, UIElement)
        If Controle IsNot Nothing AndAlso Controle.Focusable AndAlso Controle.IsEnabled AndAlso Controle.IsVisible Then Return Controle
        For Indice = 0 To VisualTreeHelper.GetChildrenCount(Elemento) - 1
            Dim Achado = Primeiro_Focavel(VisualTreeHelper.GetChild(Elemento, Indice))
            If Achado IsNot Nothing Then Return Achado
        Next
        Return Nothing
    End Function

End Class
