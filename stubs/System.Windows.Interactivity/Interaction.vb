' Stand-in for System.Windows.Interactivity.Interaction (the Blend behaviours library): the behaviours attached to an
' element (Interaction.Behaviors in XAML).
Public NotInheritable Class Interaction

    Private Shared ReadOnly BehaviorsProperty As DependencyProperty = DependencyProperty.RegisterAttached("ShadowBehaviors", GetType(BehaviorCollection), GetType(Interaction))

    Private Sub New()
    End Sub

    Public Shared Function GetBehaviors(obj As DependencyObject) As BehaviorCollection
        Dim Colecao = CType(obj.GetValue(BehaviorsProperty), BehaviorCollection)
        If Colecao Is Nothing Then
            Colecao = New BehaviorCollection()
            obj.SetValue(BehaviorsProperty, Colecao)
            Colecao.Attach(obj)
        End If
        Return Colecao
    End Function

End Class
