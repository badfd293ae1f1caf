''' <summary>The main element of a JaltaRioCabecalho (usually the title text), placed where Posicao says.</summary>
Public Class JaltaRioCabecalho_ItemPrincipal
    Inherits ContentControl

    Public Shared ReadOnly PosicaoProperty As DependencyProperty = DependencyProperty.Register("Posicao", GetType(String), GetType(JaltaRioCabecalho_ItemPrincipal), New PropertyMetadata("Centro"))

    ''' <summary>Esquerda, Centro or Direita.</summary>
    Public Property Posicao As String
        Get
            Return CStr(GetValue(PosicaoProperty))
        End Get
        Set(value As String)
            SetValue(PosicaoProperty, value)
        End Set
    End Property

End Class
