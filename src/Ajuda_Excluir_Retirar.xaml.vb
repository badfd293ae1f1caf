''' <summary>
''' Code-behind for a popup that inherits everything from JaltaRioPopup.
''' </summary>
Public Class Ajuda_Excluir_Retirar
    Inherits JaltaRioControls.JaltaRioPopup

End Class
