Imports S9_Classe_Dados

''' <summary>An employee (Linha) and the permissions to be given to him (Permissoes, copies marked for insertion).</summary>
Public Class Funcionario_Permissoes
    Public Property Linha As Funcionarios
    Public Property Permissoes As List(Of Funcionarios_Conf)
End Class
