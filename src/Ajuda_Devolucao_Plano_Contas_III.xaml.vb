''' <summary>
''' Help popup with no code of its own. All behaviour comes from JaltaRioPopup.
''' </summary>
Public Class Ajuda_Devolucao_Plano_Contas_III
    Inherits JaltaRioControls.JaltaRioPopup
End Class
