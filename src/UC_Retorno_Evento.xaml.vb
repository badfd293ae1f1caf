''' <summary>
''' Empty code-behind class with no members of its own.
''' </summary>
Public Class UC_Retorno_Evento

End Class
