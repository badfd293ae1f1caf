''' <summary>
''' Propriedades anexadas de aparência lidas pelos estilos: Imagem_Threshold (o nome do ícone que o
''' botão mostra) e Cor_Hover (a cor, pelo nome, do fundo sob o mouse).
''' </summary>
Public Class JaltaRioControls_Style

    Public Shared ReadOnly Imagem_ThresholdProperty As DependencyProperty = DependencyProperty.RegisterAttached("Imagem_Threshold", GetType(String), GetType(JaltaRioControls_Style), New PropertyMetadata(Nothing))
    Public Shared ReadOnly Cor_HoverProperty As DependencyProperty = DependencyProperty.RegisterAttached("Cor_Hover", GetType(String), GetType(JaltaRioControls_Style), New PropertyMetadata(Nothing))

    Public Shared Function GetImagem_Threshold(Elemento As DependencyObject) As String
        Return CStr(Elemento.GetValue(Imagem_ThresholdProperty))
    End Function

    Public Shared Sub SetImagem_Threshold(Elemento As DependencyObject, Valor As String)
        Elemento.SetValue(Imagem_ThresholdProperty, Valor)
    End Sub

    Public Shared Function GetCor_Hover(Elemento As DependencyObject) As String
        Return CStr(Elemento.GetValue(Cor_HoverProperty))
    End Function

    Public Shared Sub SetCor_Hover(Elemento As DependencyObject, Valor As String)
        Elemento.SetValue(Cor_HoverProperty, Valor)
    End Sub

End Class
