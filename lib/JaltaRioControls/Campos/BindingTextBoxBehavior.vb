''' <summary>
''' Placed in a text box's Interaction.Behaviors: with UpdateSourceTrigger PropertyChanged the text binding passes each
''' change to its source as the user types, instead of waiting for the field to lose focus.
''' </summary>
Public Class BindingTextBoxBehavior
    Inherits System.Windows.Interactivity.Behavior(Of TextBox)

    Public Shared ReadOnly UpdateSourceTriggerProperty As DependencyProperty =
        DependencyProperty.Register("UpdateSourceTrigger", GetType(UpdateSourceTrigger), GetType(BindingTextBoxBehavior), New PropertyMetadata(UpdateSourceTrigger.Default))

    Public Property UpdateSourceTrigger As UpdateSourceTrigger
        Get
            Return CType(GetValue(UpdateSourceTriggerProperty), UpdateSourceTrigger)
        End Get
        Set(value As UpdateSourceTrigger)
            SetValue(UpdateSourceTriggerProperty, value)
        End Set
    End Property

    Protected Overrides Sub OnAttached()
        MyBase.OnAttached()
        AddHandler AssociatedObject.TextChanged, AddressOf Texto_Alterado
    End Sub

    Protected Overrides Sub OnDetaching()
        RemoveHandler AssociatedObject.TextChanged, AddressOf Texto_Alterado
        MyBase.OnDetaching()
    End Sub

    Private Sub Texto_Alterado(sender As Object, e As TextChangedEventArgs)
        If UpdateSourceTrigger <> UpdateSourceTrigger.PropertyChanged Then Exit Sub
        Dim Ligacao = AssociatedObject.GetBindingExpression(TextBox.TextProperty)
        If Ligacao IsNot Nothing Then Ligacao.UpdateSource()
    End Sub

End Class
