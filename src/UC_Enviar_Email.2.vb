''' <summary>
''' The controller type must implement both IEnvio_Email and BindableBase, so one object can send
''' the mail and drive bindings.
''' </summary>
Public Class UC_Enviar_Email(Of Tipo_Controlador As {S9_Classes.IEnvio_Email, JaltaRio_Classe_Dados.BindableBase})
    Inherits UC_Enviar_Email

End Class
