''' <summary>Propriedade anexada Mostra_Lupa: liga a lupa (e a busca pela seta para baixo) de um JaltaRioTextBox.</summary>
Public Class Pesquisa

    Public Shared ReadOnly Mostra_LupaProperty As DependencyProperty = DependencyProperty.RegisterAttached("Mostra_Lupa", GetType(Boolean), GetType(Pesquisa), New PropertyMetadata(False, AddressOf Mostra_Lupa_Mudou))

    Public Shared Function GetMostra_Lupa(Elemento As DependencyObject) As Boolean
        Return CBool(Elemento.GetValue(Mostra_LupaProperty))
    End Function

    Public Shared Sub SetMostra_Lupa(Elemento As DependencyObject, Valor As Boolean)
        Elemento.SetValue(Mostra_LupaProperty, Valor)
    End Sub

    Private Shared Sub Mostra_Lupa_Mudou(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim Campo As JaltaRioTextBox = TryCast(d, JaltaRioTextBox)
        If Campo IsNot Nothing Then Campo.Mostrar_Lupa = CBool(e.NewValue)
    End Sub

End Class
