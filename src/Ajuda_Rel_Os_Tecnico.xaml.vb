''' <summary>
''' Declares the class with no members, so it adds no behavior, fields or state of its own.
''' </summary>
Public Class Ajuda_Rel_Os_Tecnico


End Class
