Public Class Item_Combo
    Inherits ComboBoxItem

    #Region "Propriedades das telas"
    ' Valores que as telas definem no XAML; os estilos e modelos do controle os leem.

    Public Shared ReadOnly TextProperty As DependencyProperty = DependencyProperty.Register("Text", GetType(String), GetType(Item_Combo))
    Public Property Text As String
        Get
            Return CType(GetValue(TextProperty), String)
        End Get
        Set(value As String)
            SetValue(TextProperty, value)
        End Set
    End Property
    #End Region

End Class
