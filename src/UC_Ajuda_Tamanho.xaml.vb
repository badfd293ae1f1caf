''' <summary>
''' The class body is empty; no fields, properties or methods appear.
''' </summary>
Public Class Ajuda_Configuracao_Tamanho
End Class
