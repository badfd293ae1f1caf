' Declares ChequesSettingsControl with an empty body, adding no members or event handlers.
Imports JaltaRioControls

Public Class ChequesSettingsControl

End Class
