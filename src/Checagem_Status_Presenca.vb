''' <summary>
''' Attached property of an employee's presence mark: Validacao is the screen that checks the presence it shows (the
''' messages screen), kept on the mark.
''' </summary>
Public Class Checagem_Status_Presenca

    Public Shared ReadOnly ValidacaoProperty As DependencyProperty = DependencyProperty.RegisterAttached("Validacao", GetType(Object), GetType(Checagem_Status_Presenca), New PropertyMetadata(Nothing))

    Public Shared Function GetValidacao(ByVal element As DependencyObject) As Object
        Return element.GetValue(ValidacaoProperty)
    End Function

    Public Shared Sub SetValidacao(ByVal element As DependencyObject, ByVal value As Object)
        element.SetValue(ValidacaoProperty, value)
    End Sub

End Class
