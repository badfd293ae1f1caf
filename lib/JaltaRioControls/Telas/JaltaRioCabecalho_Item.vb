''' <summary>An element written inside a JaltaRioCabecalho, placed at its left, centre or right (Alinhamento).</summary>
Public Class JaltaRioCabecalho_Item
    Inherits ContentControl

    Public Shared ReadOnly AlinhamentoProperty As DependencyProperty = DependencyProperty.Register("Alinhamento", GetType(String), GetType(JaltaRioCabecalho_Item), New PropertyMetadata("Centro"))

    ''' <summary>Esquerda, Centro or Direita.</summary>
    Public Property Alinhamento As String
        Get
            Return CStr(GetValue(AlinhamentoProperty))
        End Get
        Set(value As String)
            SetValue(AlinhamentoProperty, value)
        End Set
    End Property

End Class
