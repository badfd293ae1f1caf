''' <summary>A close button placed anywhere inside a header: closes as the header's own close button does.</summary>
Public Class JaltaRioCabecalho_Botao
    Inherits Button

    Protected Overrides Sub OnClick()
        MyBase.OnClick()
        Dim Elemento As DependencyObject = Me
        Do
            Elemento = If(VisualTreeHelper.GetParent(Elemento), LogicalTreeHelper.GetParent(Elemento))
        Loop Until Elemento Is Nothing OrElse TypeOf Elemento Is JaltaRioCabecalho
        If Elemento IsNot Nothing Then DirectCast(Elemento, JaltaRioCabecalho).Fechar()
    End Sub

End Class
