''' <summary>
''' Window of the program. ExibirFechar (attached, also set on popups) says whether the close button of the
''' window or popup frame is shown; a window without it cannot be closed from its frame.
''' </summary>
Public Class JaltaRioCustomWindow
    Inherits Window

    Public Shared ReadOnly ExibirFecharProperty As DependencyProperty = DependencyProperty.RegisterAttached("ExibirFechar", GetType(Boolean), GetType(JaltaRioCustomWindow), New FrameworkPropertyMetadata(True))

    Public Shared Function GetExibirFechar(Elemento As DependencyObject) As Boolean
        Return CBool(Elemento.GetValue(ExibirFecharProperty))
    End Function

    Public Shared Sub SetExibirFechar(Elemento As DependencyObject, Valor As Boolean)
        Elemento.SetValue(ExibirFecharProperty, Valor)
    End Sub

    Protected Overrides Sub OnClosing(e As System.ComponentModel.CancelEventArgs)
        If Not GetExibirFechar(Me) AndAlso Not _Fechando_Pelo_Codigo Then e.Cancel = True
        MyBase.OnClosing(e)
    End Sub

    Private _Fechando_Pelo_Codigo As Boolean

    ''' <summary>Closes the window even when its frame offers no close button.</summary>
    Public Sub Fechar()
        _Fechando_Pelo_Codigo = True
        Close()
    End Sub

End Class
