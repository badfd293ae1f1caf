''' <summary>
''' The class body is empty; it adds no members or behaviour here.
''' </summary>
Public Class Ajuda_Configuracao_Colunas
End Class
