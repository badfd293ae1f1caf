''' <summary>
''' Popup control that adds no behavior beyond its JaltaRioPopup base.
''' </summary>
Public Class UC_Escritorio_Mensagem_Configuracao_Geral_Fotos
    Inherits JaltaRioControls.JaltaRioPopup

    Private Sub JaltaRioPopup_Activated(sender As Object, e As EventArgs)

    End Sub

End Class
