''' <summary>
''' Row of the table View_Documentos: a stored document (the columns are those of Documentos).
''' </summary>
Public Class View_Documentos
    Inherits Documentos
End Class
