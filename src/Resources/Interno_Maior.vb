Namespace Resources

    ''' <summary>
    ''' Attached String that gives a field the inner name of what it holds (the advanced entries and
    ''' exits report's cash register field is "Caixa"). The value is kept on the field for whoever
    ''' reads it.
    ''' </summary>
    Public Class Interno_Maior

        Public Shared ReadOnly NameProperty As DependencyProperty = DependencyProperty.RegisterAttached("Name", GetType(String), GetType(Interno_Maior), New PropertyMetadata(Nothing))

        Public Shared Function GetName(ByVal element As DependencyObject) As String
            Return CType(element.GetValue(NameProperty), String)
        End Function

        Public Shared Sub SetName(ByVal element As DependencyObject, ByVal value As String)
            element.SetValue(NameProperty, value)
        End Sub

    End Class

End Namespace
