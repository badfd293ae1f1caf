''' <summary>Section title like JaltaRioPainelTitulo whose text is set as Texto.</summary>
Public Class JaltaRioPainelTitulo2
    Inherits JaltaRioPainelTitulo

    Public Shared ReadOnly TextoProperty As DependencyProperty = DependencyProperty.Register("Texto", GetType(String), GetType(JaltaRioPainelTitulo2), New PropertyMetadata(Nothing, Sub(d, e) DirectCast(d, JaltaRioPainelTitulo2).Titulo = CStr(e.NewValue)))
    Public Property Texto As String
        Get
            Return CStr(GetValue(TextoProperty))
        End Get
        Set(value As String)
            SetValue(TextoProperty, value)
        End Set
    End Property

End Class
