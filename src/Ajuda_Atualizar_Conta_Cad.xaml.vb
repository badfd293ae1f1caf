''' <summary>
''' Help popup with no code of its own. All behaviour comes from JaltaRioPopup.
''' </summary>
Public Class Ajuda_Atualizar_Conta_Cad

End Class
