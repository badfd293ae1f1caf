''' <summary>
''' Modelo de célula de uma coluna de lista (JaltaRioGridViewColumn): mostra a Propriedade do item,
''' alinhada à Esquerda, ao Centro ou à Direita.
''' </summary>
Public Class TemplateColuna
    Inherits DataTemplate

    Private _Propriedade As String
    Private _Alinhamento As String = "Esquerda"

    Public Property Propriedade As String
        Get
            Return _Propriedade
        End Get
        Set(value As String)
            _Propriedade = value
            Montar()
        End Set
    End Property

    Public Property Alinhamento As String
        Get
            Return _Alinhamento
        End Get
        Set(value As String)
            _Alinhamento = value
            Montar()
        End Set
    End Property

    Private Sub Montar()
        If IsSealed Then Return
        Dim Texto As New FrameworkElementFactory(GetType(TextBlock))
        If Not String.IsNullOrEmpty(_Propriedade) Then Texto.SetBinding(TextBlock.TextProperty, New Binding(_Propriedade))
        Dim Alinhar As TextAlignment = TextAlignment.Left
        Select Case If(_Alinhamento, "").ToLowerInvariant()
            Case "centro", "centralizado" : Alinhar = TextAlignment.Center
            Case "direita" : Alinhar = TextAlignment.Right
        End Select
        Texto.SetValue(TextBlock.TextAlignmentProperty, Alinhar)
        VisualTree = Texto
    End Sub

End Class
