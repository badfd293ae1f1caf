Public Class JaltaRioGridViewColumn
    Inherits GridViewColumn

    #Region "Propriedades das telas"
    ' Valores que as telas definem no XAML; os estilos e modelos do controle os leem.

    Public Shared ReadOnly Width_MaxProperty As DependencyProperty = DependencyProperty.Register("Width_Max", GetType(Double), GetType(JaltaRioGridViewColumn))
    Public Property Width_Max As Double
        Get
            Return CType(GetValue(Width_MaxProperty), Double)
        End Get
        Set(value As Double)
            SetValue(Width_MaxProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Width_MinProperty As DependencyProperty = DependencyProperty.Register("Width_Min", GetType(Double), GetType(JaltaRioGridViewColumn))
    Public Property Width_Min As Double
        Get
            Return CType(GetValue(Width_MinProperty), Double)
        End Get
        Set(value As Double)
            SetValue(Width_MinProperty, value)
        End Set
    End Property

    Public Shared ReadOnly SortMemberPathProperty As DependencyProperty = DependencyProperty.Register("SortMemberPath", GetType(String), GetType(JaltaRioGridViewColumn))
    Public Property SortMemberPath As String
        Get
            Return CType(GetValue(SortMemberPathProperty), String)
        End Get
        Set(value As String)
            SetValue(SortMemberPathProperty, value)
        End Set
    End Property
    #End Region

End Class
