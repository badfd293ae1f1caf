Imports System.Windows.Controls.Primitives

''' <summary>The header of a grid column, for styles that name it.</summary>
Public Class JaltaRioDataGridColumnHeader
    Inherits DataGridColumnHeader

    ''' <summary>Where the header's text sits across it (the header is the column's sort button).</summary>
    Public Shared ReadOnly HorizontalAlignmentButtonProperty As DependencyProperty = DependencyProperty.Register("HorizontalAlignmentButton", GetType(HorizontalAlignment), GetType(JaltaRioDataGridColumnHeader), New PropertyMetadata(HorizontalAlignment.Left, Sub(d, e) CType(d, JaltaRioDataGridColumnHeader).HorizontalContentAlignment = CType(e.NewValue, HorizontalAlignment)))

    Public Property HorizontalAlignmentButton As HorizontalAlignment
        Get
            Return CType(GetValue(HorizontalAlignmentButtonProperty), HorizontalAlignment)
        End Get
        Set(value As HorizontalAlignment)
            SetValue(HorizontalAlignmentButtonProperty, value)
        End Set
    End Property

End Class
