''' <summary>
''' Attached property of an item template's root: IdealSoftBulletin marks the item as a card of a list (the messages
''' screen's contacts), kept on the element for the list's styles to read.
''' </summary>
Public Class Interacao

    Public Shared ReadOnly IdealSoftBulletinProperty As DependencyProperty = DependencyProperty.RegisterAttached("IdealSoftBulletin", GetType(Boolean), GetType(Interacao), New PropertyMetadata(False))

    Public Shared Function GetIdealSoftBulletin(ByVal element As DependencyObject) As Boolean
        Return CBool(element.GetValue(IdealSoftBulletinProperty))
    End Function

    Public Shared Sub SetIdealSoftBulletin(ByVal element As DependencyObject, ByVal value As Boolean)
        element.SetValue(IdealSoftBulletinProperty, value)
    End Sub

End Class
