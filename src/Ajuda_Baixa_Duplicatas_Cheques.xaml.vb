''' <summary>
''' Declares an empty code-behind class that adds no behavior of its own.
''' </summary>
Public Class Ajuda_Baixa_Duplicatas_Cheques
End Class
