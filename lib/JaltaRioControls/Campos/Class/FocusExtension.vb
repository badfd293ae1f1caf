Namespace [Class].IsFocus

    ''' <summary>Propriedade anexada IsFocused: verdadeira, leva o foco ao controle assim que ele aparece.</summary>
    Public Class FocusExtension

        Public Shared ReadOnly IsFocusedProperty As DependencyProperty = DependencyProperty.RegisterAttached("IsFocused", GetType(Boolean), GetType(FocusExtension), New FrameworkPropertyMetadata(False, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, AddressOf Foco_Mudou))

        Public Shared Function GetIsFocused(Elemento As DependencyObject) As Boolean
            Return CBool(Elemento.GetValue(IsFocusedProperty))
        End Function

        Public Shared Sub SetIsFocused(Elemento As DependencyObject, Valor As Boolean)
            Elemento.SetValue(IsFocusedProperty, Valor)
        End Sub

        Private Shared Sub Foco_Mudou(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
            Dim Elemento As FrameworkElement = TryCast(d, FrameworkElement)
            If Elemento Is Nothing OrElse Not CBool(e.NewValue) Then Return
            If Elemento.IsLoaded Then
                Elemento.Focus()
            Else
                Dim Focar As RoutedEventHandler = Nothing
                Focar = Sub(s, a)
                            RemoveHandler Elemento.Loaded, Focar
                            Elemento.Focus()
                        End Sub
                AddHandler Elemento.Loaded, Focar
            End If
        End Sub

    End Class

End Namespace
