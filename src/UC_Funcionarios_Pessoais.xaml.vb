''' <summary>
''' Code-behind class for the user control, with no members of its own.
''' </summary>
Public Class UC_Funcionarios_Pessoais

End Class
