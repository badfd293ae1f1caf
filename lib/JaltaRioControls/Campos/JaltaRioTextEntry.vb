''' <summary>Propriedade anexada Campo_Obrigatorio para qualquer campo de texto: ao sair dele em branco, o campo é marcado.</summary>
Public Class JaltaRioTextEntry

    Public Shared ReadOnly Campo_ObrigatorioProperty As DependencyProperty = DependencyProperty.RegisterAttached("Campo_Obrigatorio", GetType(Boolean), GetType(JaltaRioTextEntry), New PropertyMetadata(False, AddressOf Campo_Obrigatorio_Mudou))

    Public Shared Function GetCampo_Obrigatorio(Elemento As DependencyObject) As Boolean
        Return CBool(Elemento.GetValue(Campo_ObrigatorioProperty))
    End Function

    Public Shared Sub SetCampo_Obrigatorio(Elemento As DependencyObject, Valor As Boolean)
        Elemento.SetValue(Campo_ObrigatorioProperty, Valor)
    End Sub

    Private Shared Sub Campo_Obrigatorio_Mudou(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        If TypeOf d Is JaltaRioTextBox Then
            CType(d, JaltaRioTextBox).Campo_Obrigatorio = CBool(e.NewValue)
        ElseIf TypeOf d Is JaltaRioComboBox Then
            CType(d, JaltaRioComboBox).Campo_Obrigatorio = CBool(e.NewValue)
        End If
    End Sub

End Class
