''' <summary>The body of a JaltaRioPopup, with the popup's standard inner spacing.</summary>
Public Class JaltaRioPopup_Item
    Inherits ContentControl

    Public Sub New()
        Padding = New Thickness(8)
    End Sub

End Class
