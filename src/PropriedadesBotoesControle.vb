''' <summary>
''' Attached property of an element whose rendering cache follows its state: CacheMode_Neste_Estado is the cache mode
''' (System.Windows.Media.CacheMode) the element takes while it holds that value; any other value leaves the element
''' without a cache.
''' </summary>
Public Class PropriedadesBotoesControle

    Public Shared ReadOnly CacheMode_Neste_EstadoProperty As DependencyProperty = DependencyProperty.RegisterAttached("CacheMode_Neste_Estado", GetType(Object), GetType(PropriedadesBotoesControle), New PropertyMetadata(Nothing, AddressOf CacheMode_Neste_Estado_Mudou))

    Public Shared Function GetCacheMode_Neste_Estado(ByVal element As DependencyObject) As Object
        Return element.GetValue(CacheMode_Neste_EstadoProperty)
    End Function

    Public Shared Sub SetCacheMode_Neste_Estado(ByVal element As DependencyObject, ByVal value As Object)
        element.SetValue(CacheMode_Neste_EstadoProperty, value)
    End Sub

    Private Shared Sub CacheMode_Neste_Estado_Mudou(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim Elemento = TryCast(d, UIElement)
        If Elemento Is Nothing Then Exit Sub
        Elemento.CacheMode = TryCast(e.NewValue, CacheMode)
    End Sub

End Class
