''' <summary>
''' Declares the class with no members, so it adds no code-level behavior.
''' </summary>
Public Class UC_Entradas_Configuracoes_Custo

End Class
