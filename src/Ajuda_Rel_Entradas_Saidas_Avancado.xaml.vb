Imports JaltaRioControls

''' <summary>
''' Help popup for the advanced filter tab. It adds nothing to JaltaRioPopup.
''' </summary>
Public Class Ajuda_Rel_Entradas_Saidas_Avancado : Inherits JaltaRioPopup


End Class
