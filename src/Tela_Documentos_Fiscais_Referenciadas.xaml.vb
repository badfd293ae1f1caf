''' <summary>
''' Declares an empty class whose body adds no members or behavior.
''' </summary>
Public Class Tela_Documentos_Fiscais_Referenciadas


End Class
