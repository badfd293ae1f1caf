''' <summary>Painel que quebra linha; Identificacao (anexada) numera os blocos dentro dele.</summary>
Public Class JaltaRioWrapPanel
    Inherits WrapPanel

    Public Shared ReadOnly IdentificacaoProperty As DependencyProperty = DependencyProperty.RegisterAttached("Identificacao", GetType(Integer), GetType(JaltaRioWrapPanel), New PropertyMetadata(0))

    Public Shared Function GetIdentificacao(Elemento As DependencyObject) As Integer
        Return CInt(Elemento.GetValue(IdentificacaoProperty))
    End Function

    Public Shared Sub SetIdentificacao(Elemento As DependencyObject, Valor As Integer)
        Elemento.SetValue(IdentificacaoProperty, Valor)
    End Sub

    ''' <summary>O bloco do painel com a identificação dada.</summary>
    Public Function Bloco(Identificacao As Integer) As UIElement
        Return Children.OfType(Of UIElement).FirstOrDefault(Function(c) GetIdentificacao(c) = Identificacao)
    End Function

    #Region "Propriedades das telas"
    ' Valores que as telas definem no XAML; os estilos e modelos do controle os leem.

    #End Region

End Class
