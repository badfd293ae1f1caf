' Stand-in for Xceed.Wpf.DataGrid.CellEditor (Xceed DataGrid for WPF): the template a Column edits its cells with.
Public Class CellEditor
    Inherits DependencyObject

    Public Shared ReadOnly EditTemplateProperty As DependencyProperty = DependencyProperty.Register("EditTemplate", GetType(DataTemplate), GetType(CellEditor))

    Public Property EditTemplate As DataTemplate
        Get
            Return CType(GetValue(EditTemplateProperty), DataTemplate)
        End Get
        Set(value As DataTemplate)
            SetValue(EditTemplateProperty, value)
        End Set
    End Property

End Class
