''' <summary>
''' Declares the class with no members, so it adds no code-level behavior.
''' </summary>
Public Class Ajuda_Manter_Desc_Perc_Entradas

End Class
