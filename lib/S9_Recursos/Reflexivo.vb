''' <summary>
''' Moldura de um ícone de situação de cadastro; Tipo diz a situação que o ícone marca (Inativo, Fixo ...)
''' e vira a dica do ícone.
''' </summary>
Public Class Reflexivo
    Inherits ContentControl

    Public Shared ReadOnly TipoProperty As DependencyProperty =
        DependencyProperty.Register("Tipo", GetType(String), GetType(Reflexivo), New PropertyMetadata("", AddressOf Alterou_Tipo))

    Public Property Tipo As String
        Get
            Return CStr(GetValue(TipoProperty))
        End Get
        Set(value As String)
            SetValue(TipoProperty, value)
        End Set
    End Property

    Private Shared Sub Alterou_Tipo(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim Moldura = DirectCast(d, Reflexivo)
        If Moldura.ReadLocalValue(ToolTipProperty) Is DependencyProperty.UnsetValue OrElse TypeOf Moldura.ToolTip Is String Then
            Moldura.ToolTip = If(String.IsNullOrEmpty(CStr(e.NewValue)), Nothing, CStr(e.NewValue))
        End If
    End Sub

End Class
