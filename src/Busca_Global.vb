''' <summary>
''' Attached properties of a field that takes part in the global search: Condicao is the search
''' condition the field gives, where {TEXT} stands for what is typed in it (the stock count screen's
''' code field gives "Busca_Produto={TEXT}"); Mostra tells whether the field is shown to the global
''' search. The values are kept on the field for the search to read.
''' </summary>
Public Class Busca_Global

    Public Shared ReadOnly CondicaoProperty As DependencyProperty = DependencyProperty.RegisterAttached("Condicao", GetType(String), GetType(Busca_Global), New PropertyMetadata(Nothing))

    Public Shared ReadOnly MostraProperty As DependencyProperty = DependencyProperty.RegisterAttached("Mostra", GetType(Boolean), GetType(Busca_Global), New PropertyMetadata(False))

    Public Shared Function GetCondicao(ByVal element As DependencyObject) As String
        Return CType(element.GetValue(CondicaoProperty), String)
    End Function

    Public Shared Sub SetCondicao(ByVal element As DependencyObject, ByVal value As String)
        element.SetValue(CondicaoProperty, value)
    End Sub

    Public Shared Function GetMostra(ByVal element As DependencyObject) As Boolean
        Return CBool(element.GetValue(MostraProperty))
    End Function

    Public Shared Sub SetMostra(ByVal element As DependencyObject, ByVal value As Boolean)
        element.SetValue(MostraProperty, value)
    End Sub

End Class
