''' <summary>
''' Declares the class with no members of its own here.
''' </summary>
Public Class UC_Rel_Entradas_Saidas_Fiscais
End Class
