''' <summary>
''' Declares no members here, adding no behavior of its own in code.
''' </summary>
Public Class Ajuda_NFe_Destinadas

End Class
