Imports JaltaRioControls
''' <summary>
''' Popup type with no members beyond those of JaltaRioPopup.
''' </summary>
Public Class Ajuda_Filial_Lucratividade_Produto
    Inherits JaltaRioPopup
End Class
