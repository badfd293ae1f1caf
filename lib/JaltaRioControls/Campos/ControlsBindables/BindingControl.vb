Namespace ControlsBindables

    ''' <summary>
    ''' Propriedade anexada PropertyValue: o nome completo (Tipo.Propriedade) do campo do registro que o
    ''' controle mostra, para a tela achar o controle de um campo (mensagens, foco).
    ''' </summary>
    Public Class BindingControl

        Public Shared ReadOnly PropertyValueProperty As DependencyProperty = DependencyProperty.RegisterAttached("PropertyValue", GetType(String), GetType(BindingControl), New PropertyMetadata(Nothing))

        Public Shared Function GetPropertyValue(Elemento As DependencyObject) As String
            Return CStr(Elemento.GetValue(PropertyValueProperty))
        End Function

        Public Shared Sub SetPropertyValue(Elemento As DependencyObject, Valor As String)
            Elemento.SetValue(PropertyValueProperty, Valor)
        End Sub

        ''' <summary>O controle, dentro de Raiz, ligado ao campo (pelo nome da propriedade, com ou sem o tipo).</summary>
        Public Shared Function Localizar(Raiz As DependencyObject, Propriedade As String) As FrameworkElement
            If Raiz Is Nothing OrElse String.IsNullOrEmpty(Propriedade) Then Return Nothing
            For Each Filho As Object In LogicalTreeHelper.GetChildren(Raiz)
                Dim Elemento As DependencyObject = TryCast(Filho, DependencyObject)
                If Elemento Is Nothing Then Continue For
                Dim Valor As String = GetPropertyValue(Elemento)
                If Valor IsNot Nothing AndAlso (Valor = Propriedade OrElse Valor.EndsWith("." & Propriedade)) AndAlso TypeOf Elemento Is FrameworkElement Then Return CType(Elemento, FrameworkElement)
                Dim Achado As FrameworkElement = Localizar(Elemento, Propriedade)
                If Achado IsNot Nothing Then Return Achado
            Next
            Return Nothing
        End Function

    End Class

End Namespace
