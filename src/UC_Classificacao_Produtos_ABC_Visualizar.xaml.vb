''' <summary>
''' Declares the control, with no code-behind members of its own.
''' </summary>
Public Class UC_Classificacao_Produtos_ABC_Visualizar

End Class
