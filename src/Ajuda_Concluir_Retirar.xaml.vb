''' <summary>
''' Code-behind for a popup that inherits all its behavior from JaltaRioPopup.
''' </summary>
Public Class Ajuda_Concluir_Retirar
    Inherits JaltaRioControls.JaltaRioPopup

End Class
