''' <summary>
''' Declares an empty class that adds no fields, methods or behaviour of its own.
''' </summary>
Public Class UC_Classes_Impostos_Imposto_Geral

End Class
