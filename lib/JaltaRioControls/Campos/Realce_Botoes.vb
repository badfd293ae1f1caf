''' <summary>Guarda o fundo original de um controle enquanto um realce (mouse em cima, pressionado, marcado) o troca.</summary>
Friend Class Realce_Botoes

    Private Shared ReadOnly Fundo_OriginalProperty As DependencyProperty = DependencyProperty.RegisterAttached("Fundo_Original", GetType(Object), GetType(Realce_Botoes), New PropertyMetadata(DependencyProperty.UnsetValue))

    Friend Shared Sub Aplicar(Controle As Control, Pincel As Brush)
        If Controle.ReadLocalValue(Fundo_OriginalProperty) Is DependencyProperty.UnsetValue Then Controle.SetValue(Fundo_OriginalProperty, Controle.ReadLocalValue(Control.BackgroundProperty))
        If Pincel IsNot Nothing Then Controle.Background = Pincel
    End Sub

    Friend Shared Sub Restaurar(Controle As Control)
        Dim Original As Object = Controle.ReadLocalValue(Fundo_OriginalProperty)
        If Original Is DependencyProperty.UnsetValue Then Return
        Controle.ClearValue(Fundo_OriginalProperty)
        If Original Is DependencyProperty.UnsetValue OrElse TypeOf Original Is Expression Then
            Controle.ClearValue(Control.BackgroundProperty)
        Else
            Controle.Background = CType(Original, Brush)
        End If
    End Sub

End Class
