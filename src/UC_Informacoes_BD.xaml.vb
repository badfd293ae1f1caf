''' <summary>
''' Declares this control class with no members or handlers of its own.
''' </summary>
Public Class UC_Informacoes_BD

End Class
