''' <summary>
''' Help popup with no code of its own. All behaviour comes from JaltaRioPopup.
''' </summary>
Public Class Ajuda_Saldos_Consolidados

End Class
