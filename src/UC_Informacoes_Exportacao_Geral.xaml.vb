''' <summary>
''' Declares the class only, and its body adds no members or behavior.
''' </summary>
Public Class UC_Informacoes_Exportacao_Geral
End Class
