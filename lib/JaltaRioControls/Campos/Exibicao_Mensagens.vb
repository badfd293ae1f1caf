''' <summary>
''' Mostra no próprio campo a mensagem de erro (borda vermelha) ou de atenção (borda laranja) e o texto
''' dela na dica do campo; sem mensagem, o campo volta à borda e dica que tinha.
''' </summary>
Public Class Exibicao_Mensagens

    Private Class Original
        Public Borda As Object
        Public Dica As Object
    End Class

    Private Shared ReadOnly OriginalProperty As DependencyProperty = DependencyProperty.RegisterAttached("Original", GetType(Original), GetType(Exibicao_Mensagens))

    Public Shared ReadOnly Cor_Erro As Brush = Brushes.Red
    Public Shared ReadOnly Cor_Atencao As Brush = Brushes.DarkOrange

    Public Shared Sub Atualizar(Campo As Control, Mensagem_Erro As String, Mensagem_Atencao As String)
        If Campo Is Nothing Then Return
        Dim Guardado As Original = CType(Campo.GetValue(OriginalProperty), Original)
        Dim Mensagem As String = If(Not String.IsNullOrEmpty(Mensagem_Erro), Mensagem_Erro, Mensagem_Atencao)
        If String.IsNullOrEmpty(Mensagem) Then
            If Guardado IsNot Nothing Then
                Restaurar(Campo, Control.BorderBrushProperty, Guardado.Borda)
                Restaurar(Campo, FrameworkElement.ToolTipProperty, Guardado.Dica)
                Campo.ClearValue(OriginalProperty)
            End If
            Return
        End If
        If Guardado Is Nothing Then
            Guardado = New Original With {.Borda = Campo.ReadLocalValue(Control.BorderBrushProperty), .Dica = Campo.ReadLocalValue(FrameworkElement.ToolTipProperty)}
            Campo.SetValue(OriginalProperty, Guardado)
        End If
        Campo.BorderBrush = If(Not String.IsNullOrEmpty(Mensagem_Erro), Cor_Erro, Cor_Atencao)
        Campo.ToolTip = Mensagem
    End Sub

    Private Shared Sub Restaurar(Campo As DependencyObject, Propriedade As DependencyProperty, Valor As Object)
        If Valor Is DependencyProperty.UnsetValue Then
            Campo.ClearValue(Propriedade)
        Else
            Campo.SetValue(Propriedade, Valor)
        End If
    End Sub

End Class
