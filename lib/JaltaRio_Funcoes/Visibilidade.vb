Imports System.Windows

''' <summary>
''' The current visibility of an element as an attached property (Visibilidade_Atual) that can be
''' bound or set; whatever it holds becomes the element's Visibility. Modulo_Visibilidade sets it.
''' </summary>
Public NotInheritable Class Visibilidade

    Public Shared ReadOnly Visibilidade_AtualProperty As DependencyProperty =
        DependencyProperty.RegisterAttached("Visibilidade_Atual", GetType(Visibility), GetType(Visibilidade),
                                            New PropertyMetadata(Visibility.Visible, AddressOf Visibilidade_Atual_Alterada))

    Private Sub New()
    End Sub

    Private Shared Sub Visibilidade_Atual_Alterada(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        If TypeOf d Is UIElement Then DirectCast(d, UIElement).Visibility = CType(e.NewValue, Visibility)
    End Sub

    Public Shared Function GetVisibilidade_Atual(Elemento As DependencyObject) As Visibility
        Return CType(Elemento.GetValue(Visibilidade_AtualProperty), Visibility)
    End Function

    Public Shared Sub SetVisibilidade_Atual(Elemento As DependencyObject, Valor As Visibility, Optional Concluido As Action = Nothing)
        Modulo_Visibilidade.SetVisibilidade_Atual(Elemento, Valor, Concluido)
    End Sub

    Public Shared Sub SetVisibilidade_Atual(Elemento As DependencyObject, Visivel As Boolean, Optional Oculto As Visibility = Visibility.Collapsed, Optional Concluido As Action = Nothing)
        Modulo_Visibilidade.SetVisibilidade_Atual(Elemento, Visivel, Oculto, Concluido)
    End Sub

End Class
