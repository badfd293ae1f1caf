''' <summary>A message shown to the user; TipoMensagem is the kind of message (an information, ...).</summary>
Public Class JaltaRioMensagem

    Public Enum TipoMensagem
        Informacao
    End Enum

End Class
