''' <summary>
''' Rótulo das telas. Text, Frase e Texto viram o conteúdo; um rótulo Pinavel pode ser fixado
''' (Pinado) com um clique, para a tela manter o valor do campo dele no próximo lançamento.
''' </summary>
Public Class JaltaRioLabel
    Inherits Label

    Public Shared ReadOnly TextProperty As DependencyProperty = DependencyProperty.Register("Text", GetType(String), GetType(JaltaRioLabel), New PropertyMetadata(Nothing, AddressOf Texto_Mudou))
    Public Shared ReadOnly FraseProperty As DependencyProperty = DependencyProperty.Register("Frase", GetType(String), GetType(JaltaRioLabel), New PropertyMetadata(Nothing, AddressOf Texto_Mudou))
    Public Shared ReadOnly TextoProperty As DependencyProperty = DependencyProperty.Register("Texto", GetType(String), GetType(JaltaRioLabel), New PropertyMetadata(Nothing, AddressOf Texto_Mudou))
    Public Shared ReadOnly PinavelProperty As DependencyProperty = DependencyProperty.Register("Pinavel", GetType(Boolean), GetType(JaltaRioLabel), New PropertyMetadata(False))
    Public Shared ReadOnly PinadoProperty As DependencyProperty = DependencyProperty.Register("Pinado", GetType(Boolean), GetType(JaltaRioLabel), New FrameworkPropertyMetadata(False, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault))

    Public Property Text As String
        Get
            Return CStr(GetValue(TextProperty))
        End Get
        Set(value As String)
            SetValue(TextProperty, value)
        End Set
    End Property

    Public Property Frase As String
        Get
            Return CStr(GetValue(FraseProperty))
        End Get
        Set(value As String)
            SetValue(FraseProperty, value)
        End Set
    End Property

    Public Property Texto As String
        Get
            Return CStr(GetValue(TextoProperty))
        End Get
        Set(value As String)
            SetValue(TextoProperty, value)
        End Set
    End Property

    ''' <summary>O usuário pode fixar o rótulo com um clique.</summary>
    Public Property Pinavel As Boolean
        Get
            Return CBool(GetValue(PinavelProperty))
        End Get
        Set(value As Boolean)
            SetValue(PinavelProperty, value)
        End Set
    End Property

    ''' <summary>O rótulo está fixado.</summary>
    Public Property Pinado As Boolean
        Get
            Return CBool(GetValue(PinadoProperty))
        End Get
        Set(value As Boolean)
            SetValue(PinadoProperty, value)
        End Set
    End Property

    Private Shared Sub Texto_Mudou(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim Rotulo As JaltaRioLabel = CType(d, JaltaRioLabel)
        If Rotulo.Content Is Nothing OrElse TypeOf Rotulo.Content Is String AndAlso CStr(Rotulo.Content) = CStr(e.OldValue) Then Rotulo.Content = e.NewValue
    End Sub

    Protected Overrides Sub OnMouseLeftButtonUp(e As MouseButtonEventArgs)
        MyBase.OnMouseLeftButtonUp(e)
        If Pinavel AndAlso IsEnabled Then
            Pinado = Not Pinado
            FontWeight = If(Pinado, FontWeights.Bold, FontWeights.Normal)
            e.Handled = True
        End If
    End Sub

    #Region "Propriedades das telas"
    ' Valores que as telas definem no XAML; os estilos e modelos do controle os leem.

    Public Shared ReadOnly Pinar_CondicionalProperty As DependencyProperty = DependencyProperty.Register("Pinar_Condicional", GetType(Object), GetType(JaltaRioLabel))
    Public Property Pinar_Condicional As Object
        Get
            Return GetValue(Pinar_CondicionalProperty)
        End Get
        Set(value As Object)
            SetValue(Pinar_CondicionalProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TamanhoProperty As DependencyProperty = DependencyProperty.Register("Tamanho", GetType(String), GetType(JaltaRioLabel))
    Public Property Tamanho As String
        Get
            Return CType(GetValue(TamanhoProperty), String)
        End Get
        Set(value As String)
            SetValue(TamanhoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly NegritoProperty As DependencyProperty = DependencyProperty.Register("Negrito", GetType(Object), GetType(JaltaRioLabel), New PropertyMetadata(Nothing, Sub(d, e) CType(d, Label).FontWeight = If(Regras_Validacao.Eh_Verdadeiro(e.NewValue), FontWeights.Bold, FontWeights.Normal)))
    Public Property Negrito As Object
        Get
            Return GetValue(NegritoProperty)
        End Get
        Set(value As Object)
            SetValue(NegritoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ImagemProperty As DependencyProperty = DependencyProperty.Register("Imagem", GetType(String), GetType(JaltaRioLabel))
    Public Property Imagem As String
        Get
            Return CType(GetValue(ImagemProperty), String)
        End Get
        Set(value As String)
            SetValue(ImagemProperty, value)
        End Set
    End Property

    Public Shared ReadOnly IdealSoft_Estilo_ControleProperty As DependencyProperty = DependencyProperty.Register("IdealSoft_Estilo_Controle", GetType(String), GetType(JaltaRioLabel))
    Public Property IdealSoft_Estilo_Controle As String
        Get
            Return CType(GetValue(IdealSoft_Estilo_ControleProperty), String)
        End Get
        Set(value As String)
            SetValue(IdealSoft_Estilo_ControleProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TextAlignmentProperty As DependencyProperty = DependencyProperty.Register("TextAlignment", GetType(String), GetType(JaltaRioLabel))
    Public Property TextAlignment As String
        Get
            Return CType(GetValue(TextAlignmentProperty), String)
        End Get
        Set(value As String)
            SetValue(TextAlignmentProperty, value)
        End Set
    End Property

    Public Shared ReadOnly PinarProperty As DependencyProperty = DependencyProperty.Register("Pinar", GetType(Boolean), GetType(JaltaRioLabel))
    Public Property Pinar As Boolean
        Get
            Return CType(GetValue(PinarProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(PinarProperty, value)
        End Set
    End Property

    Public Shared ReadOnly PinarNoLabelProperty As DependencyProperty = DependencyProperty.Register("PinarNoLabel", GetType(Boolean), GetType(JaltaRioLabel))
    Public Property PinarNoLabel As Boolean
        Get
            Return CType(GetValue(PinarNoLabelProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(PinarNoLabelProperty, value)
        End Set
    End Property
    #End Region

End Class
