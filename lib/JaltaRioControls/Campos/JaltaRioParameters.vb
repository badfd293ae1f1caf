''' <summary>
''' Parâmetros de aparência de um JaltaRioTextBox dados num só elemento do XAML: TituloEsquerda (o
''' rótulo à esquerda do campo) e Lupa (mostrar a lupa de busca).
''' </summary>
Public Class JaltaRioParameters
    Inherits DependencyObject

    Public Shared ReadOnly TituloEsquerdaProperty As DependencyProperty = DependencyProperty.Register("TituloEsquerda", GetType(String), GetType(JaltaRioParameters))
    Public Shared ReadOnly LupaProperty As DependencyProperty = DependencyProperty.Register("Lupa", GetType(Boolean), GetType(JaltaRioParameters))

    Public Property TituloEsquerda As String
        Get
            Return CStr(GetValue(TituloEsquerdaProperty))
        End Get
        Set(value As String)
            SetValue(TituloEsquerdaProperty, value)
        End Set
    End Property

    Public Property Lupa As Boolean
        Get
            Return CBool(GetValue(LupaProperty))
        End Get
        Set(value As Boolean)
            SetValue(LupaProperty, value)
        End Set
    End Property

    ''' <summary>Passa os parâmetros ao campo.</summary>
    Public Sub Aplicar(Campo As JaltaRioTextBox)
        If Campo Is Nothing Then Return
        If TituloEsquerda IsNot Nothing Then Campo.Text_Label = TituloEsquerda
        Campo.Mostrar_Lupa = Lupa
    End Sub

End Class
