''' <summary>
''' The class body is empty and contributes no members in this code.
''' </summary>
Public Class Ajuda_Configuracao_Etiquetas_Margens
End Class
