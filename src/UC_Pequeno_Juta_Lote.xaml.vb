''' <summary>
''' Declares a class with no members or handlers of its own.
''' </summary>
Public Class UC_Pequeno_Juta_Lote

End Class
