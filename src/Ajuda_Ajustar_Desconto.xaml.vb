''' <summary>
''' Help popup beside Ajustar_Desc. Its behaviour comes from JaltaRioPopup.
''' </summary>
Public Class Ajuda_Ajustar_Desconto
    Inherits JaltaRioControls.JaltaRioPopup

End Class
