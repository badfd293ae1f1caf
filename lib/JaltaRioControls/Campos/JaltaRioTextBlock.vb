Imports System.ComponentModel

''' <summary>Texto das telas; avisa TextChanged, com o texto novo, quando o texto muda (por ligação ou código).</summary>
Public Class JaltaRioTextBlock
    Inherits TextBlock

    Public Event TextChanged(sender As Object, newValue As String)

    Public Sub New()
        DependencyPropertyDescriptor.FromProperty(TextProperty, GetType(TextBlock)).AddValueChanged(Me, Sub(s, e) RaiseEvent TextChanged(Me, Text))
    End Sub

    #Region "Propriedades das telas"
    ' Valores que as telas definem no XAML; os estilos e modelos do controle os leem.

    Public Shared ReadOnly FormatProperty As DependencyProperty = DependencyProperty.Register("Format", GetType(String), GetType(JaltaRioTextBlock))
    Public Property Format As String
        Get
            Return CType(GetValue(FormatProperty), String)
        End Get
        Set(value As String)
            SetValue(FormatProperty, value)
        End Set
    End Property

    Public Shared ReadOnly HorizontalContentAlignmentProperty As DependencyProperty = DependencyProperty.Register("HorizontalContentAlignment", GetType(String), GetType(JaltaRioTextBlock))
    Public Property HorizontalContentAlignment As String
        Get
            Return CType(GetValue(HorizontalContentAlignmentProperty), String)
        End Get
        Set(value As String)
            SetValue(HorizontalContentAlignmentProperty, value)
        End Set
    End Property
    #End Region

End Class
