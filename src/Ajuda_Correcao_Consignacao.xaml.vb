''' <summary>
''' Code-behind for a popup; every behavior comes from JaltaRioPopup.
''' </summary>
Public Class Ajuda_Correcao_Consignacao
    Inherits JaltaRioControls.JaltaRioPopup

End Class
