''' <summary>Item de texto de um JaltaRioComboBox (o texto é o conteúdo e o valor do item).</summary>
Public Class Item_Combo
    Inherits ComboBoxItem

    Public Shared ReadOnly TextProperty As DependencyProperty = DependencyProperty.Register("Text", GetType(String), GetType(Item_Combo), New PropertyMetadata(Nothing, AddressOf Texto_Mudou))

    Public Property Text As String
        Get
            Return CStr(GetValue(TextProperty))
        End Get
        Set(value As String)
            SetValue(TextProperty, value)
        End Set
    End Property

    Private Shared Sub Texto_Mudou(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        CType(d, Item_Combo).Content = e.NewValue
    End Sub

    Public Overrides Function ToString() As String
        Return Text
    End Function

    #Region "Propriedades das telas"
    ' Valores que as telas definem no XAML; os estilos e modelos do controle os leem.

    #End Region

End Class
