''' <summary>A column of text: the cell shows the bound value, aligned as TextAlignment says, and edits it in a text box.</summary>
Public Class JaltaRioDataGridColuna_Texto
    Inherits JaltaRioDataGridColumn

    Public Shared ReadOnly TextAlignmentProperty As DependencyProperty = DependencyProperty.Register("TextAlignment", GetType(TextAlignment), GetType(JaltaRioDataGridColuna_Texto), New PropertyMetadata(TextAlignment.Left))

    Public Property TextAlignment As TextAlignment
        Get
            Return CType(GetValue(TextAlignmentProperty), TextAlignment)
        End Get
        Set(value As TextAlignment)
            SetValue(TextAlignmentProperty, value)
        End Set
    End Property


    Protected Overrides Function Alinhamento_Texto() As TextAlignment
        If Not String.IsNullOrEmpty(Justificar_Texto) Then Return MyBase.Alinhamento_Texto()
        Return TextAlignment
    End Function

    ''' <summary>The cell is edited in a JaltaRioTextBox (the screens read the editing element as one).</summary>
    Protected Overrides Function Gerar_Caixa_Edicao() As TextBox
        Return New JaltaRioTextBox
    End Function

End Class
