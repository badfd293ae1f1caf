''' <summary>
''' A check of a movement the screen is asked to settle (a supervisor's release): the message shown
''' and whether the user gave up.
''' </summary>
Public Class Movimento_Validar_EventArgs
    Inherits EventArgs

    Public Property Mensagem As String
    Public Property Cancelar As Boolean

End Class
