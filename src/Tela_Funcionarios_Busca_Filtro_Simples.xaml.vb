''' <summary>
''' Declares the simple filter class, which has no members of its own.
''' </summary>
Public Class Tela_Funcionarios_Busca_Filtro_Simples

End Class
