''' <summary>
''' Declares the class with no members, so it adds no code-behind behavior.
''' </summary>
Public Class Ajuda_Terceiros_Conta_Consumo

End Class
