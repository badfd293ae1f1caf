Namespace Global.S9_Settings

    ''' <summary>
    ''' Attached String that tells the kind of visibility a screen is shown with (the SAT sending
    ''' screen sets "Tela": it is shown as a whole screen). The value is kept on the element for
    ''' whoever shows it to read.
    ''' </summary>
    Public Class VisibilidadeProperty

        Public Shared ReadOnly TipoVisibilidadeProperty As DependencyProperty = DependencyProperty.RegisterAttached("TipoVisibilidade", GetType(String), GetType(VisibilidadeProperty), New PropertyMetadata(Nothing))

        Public Shared Function GetTipoVisibilidade(ByVal element As DependencyObject) As String
            Return CType(element.GetValue(TipoVisibilidadeProperty), String)
        End Function

        Public Shared Sub SetTipoVisibilidade(ByVal element As DependencyObject, ByVal value As String)
            element.SetValue(TipoVisibilidadeProperty, value)
        End Sub

    End Class

End Namespace
