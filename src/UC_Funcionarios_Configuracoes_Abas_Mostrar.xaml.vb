''' <summary>
''' Empty code-behind class that declares no members, fields or event handlers.
''' </summary>
Public Class UC_Funcionarios_Configuracoes_Abas_Mostrar

End Class
