''' <summary>
''' Adds nothing to JaltaRioPopup; its markup holds only an empty Grid.
''' </summary>
Public Class PopUp_Info_Entrega : Inherits JaltaRioControls.JaltaRioPopup

End Class
