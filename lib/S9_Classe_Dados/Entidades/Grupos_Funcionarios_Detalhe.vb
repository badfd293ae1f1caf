''' <summary>
''' A group of employees as the searches and the lists of groups chosen hold it (its key Ordem, from
''' Grupos_FuncionariosBase); the table is Grupos_Funcionarios.
''' </summary>
Public Class Grupos_Funcionarios_Detalhe
    Inherits Grupos_FuncionariosBase

End Class
