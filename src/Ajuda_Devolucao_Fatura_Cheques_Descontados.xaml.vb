''' <summary>
''' Help popup with no code of its own. All behaviour comes from JaltaRioPopup.
''' </summary>
Public Class Ajuda_Devolucao_Fatura_Cheques_Descontados
    Inherits JaltaRioControls.JaltaRioPopup

End Class
