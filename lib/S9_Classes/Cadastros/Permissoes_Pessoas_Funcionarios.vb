''' <summary>
''' What the current user may do on the employee area's registers, as their buttons read it: GrupoFuncionario, the
''' employee groups, under the employees' permissions (Funcionarios).
''' </summary>
Public Class Permissoes_Pessoas_Funcionarios

    Public ReadOnly Property GrupoFuncionario As New Permissao_Cadastro("Funcionarios")

End Class
