Imports System.Windows.Media.Animation

' Stand-in for System.Windows.Interactivity.Behavior (the Blend behaviours library): a piece of behaviour attached to an
' element; OnAttached runs when it is attached to AssociatedObject and OnDetaching before it leaves it.
Public MustInherit Class Behavior
    Inherits Animatable

    Private ReadOnly _Tipo_Associado As Type

    Protected Sub New(Tipo_Associado As Type)
        _Tipo_Associado = Tipo_Associado
    End Sub

    Protected ReadOnly Property AssociatedObject As DependencyObject

    Public Sub Attach(Elemento As DependencyObject)
        If Elemento Is _AssociatedObject Then Exit Sub
        If _AssociatedObject IsNot Nothing Then Throw New InvalidOperationException("The behaviour is already attached to another element.")
        If Elemento IsNot Nothing AndAlso Not _Tipo_Associado.IsAssignableFrom(Elemento.GetType()) Then
            Throw New InvalidOperationException("The behaviour cannot be attached to a " & Elemento.GetType().Name & ".")
        End If
        _AssociatedObject = Elemento
        If Elemento IsNot Nothing Then OnAttached()
    End Sub

    Public Sub Detach()
        If _AssociatedObject Is Nothing Then Exit Sub
        OnDetaching()
        _AssociatedObject = Nothing
    End Sub

    Protected Overridable Sub OnAttached()
    End Sub

    Protected Overridable Sub OnDetaching()
    End Sub

    Protected Overrides Function CreateInstanceCore() As Freezable
        Return CType(Activator.CreateInstance(Me.GetType()), Freezable)
    End Function

End Class
